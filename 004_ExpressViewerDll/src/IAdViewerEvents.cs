/*
 * Declares three parallel sets for the viewer's events: the dispatch interface whose methods the
 * viewer calls on advised sinks, the .NET event interface hosts subscribe through, and one
 * delegate type per event. The sets pair up by name and share parameter lists, 34 entries each, so
 * changing an event means changing all three and the provider class. A host never implements
 * IAdViewerEvents_Event itself: it reads the provider type from the ComEventInterface attribute,
 * creates it over the viewer, and adds handlers through it.
 */
namespace ExpressViewerDll
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The viewer's event (source) interface: the viewer calls these methods on every sink advised
    /// to its connection point for this IID.
    /// </summary>
    [Guid("A7D421C8-FC4D-488F-AA61-4FEC541A57B8"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IAdViewerEvents
    {
        /// <summary>
        /// Every method returns void, so a sink hands nothing back to the viewer; an object
        /// parameter travels as a VARIANT and reaches the sink as whatever boxed value was sent,
        /// which a handler has to cast itself.
        /// </summary>
        void OnBeginDraw(int a, object b);
        void OnEndDraw(int a, object b);
        void OnMouseMove(int a, int b, int c, object d);
        void OnLButtonDown(int a, int b, object c);
        void OnLButtonUp(int a, int b, object c);
        void OnLButtonDblClick(int a, int b, object c);
        void OnMButtonDown(int a, int b, object c);
        void OnMButtonUp(int a, int b, object c);
        void OnMButtonDblClick(int a, int b, object c);
        void OnRButtonDown(int a, int b, object c);
        void OnRButtonUp(int a, int b, object c);
        void OnRButtonDblClick(int a, int b, object c);
        void OnMouseWheel(int a, int b, int c, object d);
        /// <summary>
        /// OnExecuteURL is the only method of the URL group whose first parameter is an object
        /// rather than an int; its delegate keeps the same order.
        /// </summary>
        void OnExecuteURL(object a, int b, object c);
        void OnOverURL(int a, int b, object c, object d);
        void OnLeaveURL(int a, int b, object c);
        void OnKeyDown(int a, object b);
        void OnKeyUp(int a, object b);
        void OnOverObject(object a, object b);
        void OnLeaveObject(object a);
        void OnSelectObject(object a, object b);
        /// <summary>
        /// The only pair the example program and the tests subscribe to; their first parameter is
        /// declared string, so it arrives as a string rather than boxed.
        /// </summary>
        void OnBeginLoadItem(string a, object b);
        void OnEndLoadItem(string a, object b, object c);
        void OnShowUiItem(string a, object b, object c, object d);
        void OnUpdateUiItem(string a, object b, object c);
        void OnCommand(int a, int b, int c, object d);
        /// <summary>
        /// OnInitLoadItem and OnUnloadItem have the same shape as OnShowUiItem, yet each event
        /// still needs its own delegate type: delegates of equal shape are distinct types and a
        /// variable of one cannot be added to another's event.
        /// </summary>
        void OnInitLoadItem(string a, object b, object c, object d);
        void OnUnloadItem(string a, object b, object c, object d);
        void OnEventGroup(object a);
        void OnExecuteCommandEx(string a, object b, object c, object d);
        /// <summary>
        /// The Ex methods do not share the shapes of their namesakes: OnOverObjectEx and
        /// OnLeaveObjectEx start with a string, and OnSelectObjectEx takes one object where
        /// OnSelectObject takes two.
        /// </summary>
        void OnOverObjectEx(string a, object b);
        void OnLeaveObjectEx(string a);
        void OnSelectObjectEx(object a);
        void OnInternalEventGroup(object a);
    }

    /// <summary>
    /// The .NET events of IAdViewerEvents; the attribute tells the runtime which provider class
    /// implements them over the viewer's connection point.
    /// </summary>
    [ComEventInterface(typeof(IAdViewerEvents), typeof(IAdViewerEvents_EventProvider))]
    public interface IAdViewerEvents_Event
    {
        /// <summary>
        /// These events have accessors, not fields: `events.OnX += h` on this interface runs the
        /// add accessor of the provider created from the attribute, and `-=` runs its remove
        /// accessor.
        /// </summary>
        event IAdViewerEvents_OnBeginDrawEventHandler OnBeginDraw;
        event IAdViewerEvents_OnEndDrawEventHandler OnEndDraw;
        event IAdViewerEvents_OnMouseMoveEventHandler OnMouseMove;
        event IAdViewerEvents_OnLButtonDownEventHandler OnLButtonDown;
        event IAdViewerEvents_OnLButtonUpEventHandler OnLButtonUp;
        event IAdViewerEvents_OnLButtonDblClickEventHandler OnLButtonDblClick;
        event IAdViewerEvents_OnMButtonDownEventHandler OnMButtonDown;
        event IAdViewerEvents_OnMButtonUpEventHandler OnMButtonUp;
        event IAdViewerEvents_OnMButtonDblClickEventHandler OnMButtonDblClick;
        event IAdViewerEvents_OnRButtonDownEventHandler OnRButtonDown;
        event IAdViewerEvents_OnRButtonUpEventHandler OnRButtonUp;
        event IAdViewerEvents_OnRButtonDblClickEventHandler OnRButtonDblClick;
        event IAdViewerEvents_OnMouseWheelEventHandler OnMouseWheel;
        event IAdViewerEvents_OnExecuteURLEventHandler OnExecuteURL;
        event IAdViewerEvents_OnOverURLEventHandler OnOverURL;
        event IAdViewerEvents_OnLeaveURLEventHandler OnLeaveURL;
        event IAdViewerEvents_OnKeyDownEventHandler OnKeyDown;
        event IAdViewerEvents_OnKeyUpEventHandler OnKeyUp;
        event IAdViewerEvents_OnOverObjectEventHandler OnOverObject;
        event IAdViewerEvents_OnLeaveObjectEventHandler OnLeaveObject;
        event IAdViewerEvents_OnSelectObjectEventHandler OnSelectObject;
        /// <summary>
        /// In the tests, handlers on one event run in the order added, removing one of two leaves
        /// the other running, and removing a handler that was never added changes nothing.
        /// </summary>
        event IAdViewerEvents_OnBeginLoadItemEventHandler OnBeginLoadItem;
        event IAdViewerEvents_OnEndLoadItemEventHandler OnEndLoadItem;
        event IAdViewerEvents_OnShowUiItemEventHandler OnShowUiItem;
        event IAdViewerEvents_OnUpdateUiItemEventHandler OnUpdateUiItem;
        event IAdViewerEvents_OnCommandEventHandler OnCommand;
        event IAdViewerEvents_OnInitLoadItemEventHandler OnInitLoadItem;
        event IAdViewerEvents_OnUnloadItemEventHandler OnUnloadItem;
        event IAdViewerEvents_OnEventGroupEventHandler OnEventGroup;
        event IAdViewerEvents_OnExecuteCommandExEventHandler OnExecuteCommandEx;
        event IAdViewerEvents_OnOverObjectExEventHandler OnOverObjectEx;
        event IAdViewerEvents_OnLeaveObjectExEventHandler OnLeaveObjectEx;
        event IAdViewerEvents_OnSelectObjectExEventHandler OnSelectObjectEx;
        event IAdViewerEvents_OnInternalEventGroupEventHandler OnInternalEventGroup;
    }

    /// <summary>
    /// Each delegate has the same parameter list as the source method it is named after, so the
    /// viewer's arguments can be passed straight on; AddedHandlerReceivesViewerArgumentsUnchanged
    /// checks that for OnEndLoadItem.
    /// </summary>
    public delegate void IAdViewerEvents_OnBeginDrawEventHandler(int a, object b);
    public delegate void IAdViewerEvents_OnEndDrawEventHandler(int a, object b);
    public delegate void IAdViewerEvents_OnMouseMoveEventHandler(int a, int b, int c, object d);
    public delegate void IAdViewerEvents_OnLButtonDownEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnLButtonUpEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnLButtonDblClickEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnMButtonDownEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnMButtonUpEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnMButtonDblClickEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnRButtonDownEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnRButtonUpEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnRButtonDblClickEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnMouseWheelEventHandler(int a, int b, int c, object d);
    public delegate void IAdViewerEvents_OnExecuteURLEventHandler(object a, int b, object c);
    public delegate void IAdViewerEvents_OnOverURLEventHandler(int a, int b, object c, object d);
    public delegate void IAdViewerEvents_OnLeaveURLEventHandler(int a, int b, object c);
    public delegate void IAdViewerEvents_OnKeyDownEventHandler(int a, object b);
    public delegate void IAdViewerEvents_OnKeyUpEventHandler(int a, object b);
    public delegate void IAdViewerEvents_OnOverObjectEventHandler(object a, object b);
    public delegate void IAdViewerEvents_OnLeaveObjectEventHandler(object a);
    public delegate void IAdViewerEvents_OnSelectObjectEventHandler(object a, object b);
    /// <summary>
    /// A lambda such as (a, b) =&gt; … converts to this type, as in the example program and the
    /// tests' Recorder.
    /// </summary>
    public delegate void IAdViewerEvents_OnBeginLoadItemEventHandler(string a, object b);
    public delegate void IAdViewerEvents_OnEndLoadItemEventHandler(string a, object b, object c);
    public delegate void IAdViewerEvents_OnShowUiItemEventHandler(string a, object b, object c, object d);
    public delegate void IAdViewerEvents_OnUpdateUiItemEventHandler(string a, object b, object c);
    public delegate void IAdViewerEvents_OnCommandEventHandler(int a, int b, int c, object d);
    public delegate void IAdViewerEvents_OnInitLoadItemEventHandler(string a, object b, object c, object d);
    public delegate void IAdViewerEvents_OnUnloadItemEventHandler(string a, object b, object c, object d);
    public delegate void IAdViewerEvents_OnEventGroupEventHandler(object a);
    public delegate void IAdViewerEvents_OnExecuteCommandExEventHandler(string a, object b, object c, object d);
    public delegate void IAdViewerEvents_OnOverObjectExEventHandler(string a, object b);
    public delegate void IAdViewerEvents_OnLeaveObjectExEventHandler(string a);
    public delegate void IAdViewerEvents_OnSelectObjectExEventHandler(object a);
    public delegate void IAdViewerEvents_OnInternalEventGroupEventHandler(object a);
}
