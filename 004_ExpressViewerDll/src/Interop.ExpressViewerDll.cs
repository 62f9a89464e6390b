/*
 * Receives callbacks through the IAdViewerEvents interface and hands each one to a matching
 * delegate kept in a public field. Code outside the class fills those fields and the integer
 * cookie field. When an interface method is called, it checks only its own delegate and, if one is
 * set, passes every argument through unchanged and in the same order. A field left null makes its
 * event do nothing. The methods share no state beyond the fields themselves, and the only order
 * that matters is that a delegate must be assigned before the event it should observe arrives.
 */
namespace ExpressViewerDll
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None stops COM interop from generating a class interface, so COM callers
    /// reach this object only through the interfaces it implements, here IAdViewerEvents. FHidden
    /// marks the type as hidden in the type library, so type library browsers do not list it.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class IAdViewerEvents_SinkHelper : IAdViewerEvents
    {
        /// <summary>
        /// There is one field per interface event, each typed to its own handler delegate so its
        /// signature matches the method that calls it. The fields are plain public fields, so
        /// assigning with = replaces any handler already there. To run several handlers, assign a
        /// combined multicast delegate; its targets run in the order they were combined.
        /// </summary>
        public IAdViewerEvents_OnBeginDrawEventHandler m_OnBeginDrawDelegate;
        public IAdViewerEvents_OnEndDrawEventHandler m_OnEndDrawDelegate;
        public IAdViewerEvents_OnMouseMoveEventHandler m_OnMouseMoveDelegate;
        public IAdViewerEvents_OnLButtonDownEventHandler m_OnLButtonDownDelegate;
        public IAdViewerEvents_OnLButtonUpEventHandler m_OnLButtonUpDelegate;
        public IAdViewerEvents_OnLButtonDblClickEventHandler m_OnLButtonDblClickDelegate;
        public IAdViewerEvents_OnMButtonDownEventHandler m_OnMButtonDownDelegate;
        public IAdViewerEvents_OnMButtonUpEventHandler m_OnMButtonUpDelegate;
        public IAdViewerEvents_OnMButtonDblClickEventHandler m_OnMButtonDblClickDelegate;
        public IAdViewerEvents_OnRButtonDownEventHandler m_OnRButtonDownDelegate;
        public IAdViewerEvents_OnRButtonUpEventHandler m_OnRButtonUpDelegate;
        public IAdViewerEvents_OnRButtonDblClickEventHandler m_OnRButtonDblClickDelegate;
        public IAdViewerEvents_OnMouseWheelEventHandler m_OnMouseWheelDelegate;
        public IAdViewerEvents_OnExecuteURLEventHandler m_OnExecuteURLDelegate;
        public IAdViewerEvents_OnOverURLEventHandler m_OnOverURLDelegate;
        public IAdViewerEvents_OnLeaveURLEventHandler m_OnLeaveURLDelegate;
        public IAdViewerEvents_OnKeyDownEventHandler m_OnKeyDownDelegate;
        public IAdViewerEvents_OnKeyUpEventHandler m_OnKeyUpDelegate;
        public IAdViewerEvents_OnOverObjectEventHandler m_OnOverObjectDelegate;
        public IAdViewerEvents_OnLeaveObjectEventHandler m_OnLeaveObjectDelegate;
        public IAdViewerEvents_OnSelectObjectEventHandler m_OnSelectObjectDelegate;
        public IAdViewerEvents_OnBeginLoadItemEventHandler m_OnBeginLoadItemDelegate;
        public IAdViewerEvents_OnEndLoadItemEventHandler m_OnEndLoadItemDelegate;
        public IAdViewerEvents_OnShowUiItemEventHandler m_OnShowUiItemDelegate;
        public IAdViewerEvents_OnUpdateUiItemEventHandler m_OnUpdateUiItemDelegate;
        public IAdViewerEvents_OnCommandEventHandler m_OnCommandDelegate;
        public IAdViewerEvents_OnInitLoadItemEventHandler m_OnInitLoadItemDelegate;
        public IAdViewerEvents_OnUnloadItemEventHandler m_OnUnloadItemDelegate;
        public IAdViewerEvents_OnEventGroupEventHandler m_OnEventGroupDelegate;
        public IAdViewerEvents_OnExecuteCommandExEventHandler m_OnExecuteCommandExDelegate;
        public IAdViewerEvents_OnOverObjectExEventHandler m_OnOverObjectExDelegate;
        public IAdViewerEvents_OnLeaveObjectExEventHandler m_OnLeaveObjectExDelegate;
        public IAdViewerEvents_OnSelectObjectExEventHandler m_OnSelectObjectExDelegate;
        public IAdViewerEvents_OnInternalEventGroupEventHandler m_OnInternalEventGroupDelegate;
        /// <summary>
        /// Starts at zero from the constructor, and no method here reads or changes it. Any other
        /// value is written by code outside the class.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Each event method follows this pattern. With no handler assigned, it returns at once and
        /// raises no error. An exception thrown by the handler is not caught here, so it leaves
        /// this method and goes back to the caller that raised the event.
        /// </summary>
        public void OnBeginDraw(int a, object b)
        {
            if (m_OnBeginDrawDelegate != null)
            {
                m_OnBeginDrawDelegate(a, b);
            }
        }

        public void OnEndDraw(int a, object b)
        {
            if (m_OnEndDrawDelegate != null)
            {
                m_OnEndDrawDelegate(a, b);
            }
        }

        /// <summary>
        /// Four-argument events like this one pass three integers and an object straight through.
        /// Nothing here checks ranges or converts values, so handlers see exactly what the caller
        /// supplied.
        /// </summary>
        public void OnMouseMove(int a, int b, int c, object d)
        {
            if (m_OnMouseMoveDelegate != null)
            {
                m_OnMouseMoveDelegate(a, b, c, d);
            }
        }

        /// <summary>
        /// The left, middle and right button events below share this shape of two integers and an
        /// object. Each has its own field, so a handler on one button's down event is not called
        /// for that button's up or double-click events.
        /// </summary>
        public void OnLButtonDown(int a, int b, object c)
        {
            if (m_OnLButtonDownDelegate != null)
            {
                m_OnLButtonDownDelegate(a, b, c);
            }
        }

        public void OnLButtonUp(int a, int b, object c)
        {
            if (m_OnLButtonUpDelegate != null)
            {
                m_OnLButtonUpDelegate(a, b, c);
            }
        }

        public void OnLButtonDblClick(int a, int b, object c)
        {
            if (m_OnLButtonDblClickDelegate != null)
            {
                m_OnLButtonDblClickDelegate(a, b, c);
            }
        }

        public void OnMButtonDown(int a, int b, object c)
        {
            if (m_OnMButtonDownDelegate != null)
            {
                m_OnMButtonDownDelegate(a, b, c);
            }
        }

        public void OnMButtonUp(int a, int b, object c)
        {
            if (m_OnMButtonUpDelegate != null)
            {
                m_OnMButtonUpDelegate(a, b, c);
            }
        }

        public void OnMButtonDblClick(int a, int b, object c)
        {
            if (m_OnMButtonDblClickDelegate != null)
            {
                m_OnMButtonDblClickDelegate(a, b, c);
            }
        }

        public void OnRButtonDown(int a, int b, object c)
        {
            if (m_OnRButtonDownDelegate != null)
            {
                m_OnRButtonDownDelegate(a, b, c);
            }
        }

        public void OnRButtonUp(int a, int b, object c)
        {
            if (m_OnRButtonUpDelegate != null)
            {
                m_OnRButtonUpDelegate(a, b, c);
            }
        }

        public void OnRButtonDblClick(int a, int b, object c)
        {
            if (m_OnRButtonDblClickDelegate != null)
            {
                m_OnRButtonDblClickDelegate(a, b, c);
            }
        }

        /// <summary>
        /// Uses the same three-integers-and-object shape as OnMouseMove but has a separate field,
        /// so a handler set for one of the two is never called for the other.
        /// </summary>
        public void OnMouseWheel(int a, int b, int c, object d)
        {
            if (m_OnMouseWheelDelegate != null)
            {
                m_OnMouseWheelDelegate(a, b, c, d);
            }
        }

        /// <summary>
        /// Unlike the button events, the first argument here is typed object rather than int. It is
        /// forwarded without a cast, so the handler must check its runtime type itself.
        /// </summary>
        public void OnExecuteURL(object a, int b, object c)
        {
            if (m_OnExecuteURLDelegate != null)
            {
                m_OnExecuteURLDelegate(a, b, c);
            }
        }

        /// <summary>
        /// Takes two integers and then two objects, while OnLeaveURL below drops the second object.
        /// Handlers for the pair therefore need different delegate types.
        /// </summary>
        public void OnOverURL(int a, int b, object c, object d)
        {
            if (m_OnOverURLDelegate != null)
            {
                m_OnOverURLDelegate(a, b, c, d);
            }
        }

        public void OnLeaveURL(int a, int b, object c)
        {
            if (m_OnLeaveURLDelegate != null)
            {
                m_OnLeaveURLDelegate(a, b, c);
            }
        }

        /// <summary>
        /// The key events take one integer and one object. Down and up are separate fields, so a
        /// handler wanting both must be assigned to both.
        /// </summary>
        public void OnKeyDown(int a, object b)
        {
            if (m_OnKeyDownDelegate != null)
            {
                m_OnKeyDownDelegate(a, b);
            }
        }

        public void OnKeyUp(int a, object b)
        {
            if (m_OnKeyUpDelegate != null)
            {
                m_OnKeyUpDelegate(a, b);
            }
        }

        public void OnOverObject(object a, object b)
        {
            if (m_OnOverObjectDelegate != null)
            {
                m_OnOverObjectDelegate(a, b);
            }
        }

        public void OnLeaveObject(object a)
        {
            if (m_OnLeaveObjectDelegate != null)
            {
                m_OnLeaveObjectDelegate(a);
            }
        }

        public void OnSelectObject(object a, object b)
        {
            if (m_OnSelectObjectDelegate != null)
            {
                m_OnSelectObjectDelegate(a, b);
            }
        }

        /// <summary>
        /// From here several events take a string first. A null string is passed along as null,
        /// since nothing in this method checks it.
        /// </summary>
        public void OnBeginLoadItem(string a, object b)
        {
            if (m_OnBeginLoadItemDelegate != null)
            {
                m_OnBeginLoadItemDelegate(a, b);
            }
        }

        public void OnEndLoadItem(string a, object b, object c)
        {
            if (m_OnEndLoadItemDelegate != null)
            {
                m_OnEndLoadItemDelegate(a, b, c);
            }
        }

        public void OnShowUiItem(string a, object b, object c, object d)
        {
            if (m_OnShowUiItemDelegate != null)
            {
                m_OnShowUiItemDelegate(a, b, c, d);
            }
        }

        public void OnUpdateUiItem(string a, object b, object c)
        {
            if (m_OnUpdateUiItemDelegate != null)
            {
                m_OnUpdateUiItemDelegate(a, b, c);
            }
        }

        /// <summary>
        /// Forwards three integers and an object unchanged. The sink gives none of the values any
        /// meaning; that is left to the assigned handler.
        /// </summary>
        public void OnCommand(int a, int b, int c, object d)
        {
            if (m_OnCommandDelegate != null)
            {
                m_OnCommandDelegate(a, b, c, d);
            }
        }

        public void OnInitLoadItem(string a, object b, object c, object d)
        {
            if (m_OnInitLoadItemDelegate != null)
            {
                m_OnInitLoadItemDelegate(a, b, c, d);
            }
        }

        public void OnUnloadItem(string a, object b, object c, object d)
        {
            if (m_OnUnloadItemDelegate != null)
            {
                m_OnUnloadItemDelegate(a, b, c, d);
            }
        }

        /// <summary>
        /// Single-argument events like this one hand one object to the handler. A null argument is
        /// forwarded as it is.
        /// </summary>
        public void OnEventGroup(object a)
        {
            if (m_OnEventGroupDelegate != null)
            {
                m_OnEventGroupDelegate(a);
            }
        }

        public void OnExecuteCommandEx(string a, object b, object c, object d)
        {
            if (m_OnExecuteCommandExDelegate != null)
            {
                m_OnExecuteCommandExDelegate(a, b, c, d);
            }
        }

        /// <summary>
        /// This is separate from OnOverObject. Its first argument is typed string rather than
        /// object, and it has its own field, so a handler set on one of the two is not called for
        /// the other.
        /// </summary>
        public void OnOverObjectEx(string a, object b)
        {
            if (m_OnOverObjectExDelegate != null)
            {
                m_OnOverObjectExDelegate(a, b);
            }
        }

        /// <summary>
        /// Pairs with OnLeaveObject in the same way. Here the single argument is a string instead
        /// of an object.
        /// </summary>
        public void OnLeaveObjectEx(string a)
        {
            if (m_OnLeaveObjectExDelegate != null)
            {
                m_OnLeaveObjectExDelegate(a);
            }
        }

        /// <summary>
        /// Has the same single-object shape as OnEventGroup, but a handler on one of the two never
        /// receives the other's calls.
        /// </summary>
        public void OnSelectObjectEx(object a)
        {
            if (m_OnSelectObjectExDelegate != null)
            {
                m_OnSelectObjectExDelegate(a);
            }
        }

        /// <summary>
        /// The last event method follows the same null-check-then-forward pattern. Adding a new
        /// interface event means adding a field of the matching delegate type and a method like
        /// this one.
        /// </summary>
        public void OnInternalEventGroup(object a)
        {
            if (m_OnInternalEventGroupDelegate != null)
            {
                m_OnInternalEventGroupDelegate(a);
            }
        }

        /// <summary>
        /// Being internal, the constructor can be called only from inside this assembly. The
        /// assignments set the same values the fields get by default, so a new sink ignores every
        /// event until a delegate is assigned.
        /// </summary>
        internal IAdViewerEvents_SinkHelper()
        {
            // The cookie starts at zero here. Code outside the class writes any later value.
            m_dwCookie = 0;
            m_OnBeginDrawDelegate = null;
            m_OnEndDrawDelegate = null;
            m_OnMouseMoveDelegate = null;
            m_OnLButtonDownDelegate = null;
            m_OnLButtonUpDelegate = null;
            m_OnLButtonDblClickDelegate = null;
            m_OnMButtonDownDelegate = null;
            m_OnMButtonUpDelegate = null;
            m_OnMButtonDblClickDelegate = null;
            m_OnRButtonDownDelegate = null;
            m_OnRButtonUpDelegate = null;
            m_OnRButtonDblClickDelegate = null;
            m_OnMouseWheelDelegate = null;
            m_OnExecuteURLDelegate = null;
            m_OnOverURLDelegate = null;
            m_OnLeaveURLDelegate = null;
            m_OnKeyDownDelegate = null;
            m_OnKeyUpDelegate = null;
            m_OnOverObjectDelegate = null;
            m_OnLeaveObjectDelegate = null;
            m_OnSelectObjectDelegate = null;
            m_OnBeginLoadItemDelegate = null;
            m_OnEndLoadItemDelegate = null;
            m_OnShowUiItemDelegate = null;
            m_OnUpdateUiItemDelegate = null;
            m_OnCommandDelegate = null;
            m_OnInitLoadItemDelegate = null;
            m_OnUnloadItemDelegate = null;
            m_OnEventGroupDelegate = null;
            m_OnExecuteCommandExDelegate = null;
            m_OnOverObjectExDelegate = null;
            m_OnLeaveObjectExDelegate = null;
            m_OnSelectObjectExDelegate = null;
            m_OnInternalEventGroupDelegate = null;
        }
    }
}
