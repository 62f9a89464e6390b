/*
 * Connects .NET event handlers to a COM connection point on a viewer object. The constructor keeps
 * the object's IConnectionPointContainer. The first handler added to any event looks up one
 * connection point and creates a shared list. Every += makes a fresh sink helper, advises it on
 * that connection point, records the cookie returned and stores the handler in the helper's field
 * for that one event. Every -= finds the first helper holding an equal handler for that event,
 * unadvises its cookie and drops it; when that was the last helper, the connection point is
 * released and the next += repeats the lookup. All accessors lock the instance because they share
 * this state.
 */
namespace ExpressViewerDll {
    using System;
    using System.Collections;
    
    internal sealed partial class IAdViewerEvents_EventProvider : IAdViewerEvents_Event, System.IDisposable {
        
        /// <summary>
        /// Assigned only by the constructor and never cleared or released here. That lets Init run
        /// again after the last handler has been removed and the connection point has been let go.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Holds one entry per live subscription across all events, in the order they were added.
        /// It is null before the first add and again after the last remove, and the remove
        /// accessors test for that null to return early.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means either no lookup has happened yet or the last subscription was removed; each
        /// add accessor treats null as the cue to call Init. The same connection point serves every
        /// event of this provider.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the outgoing event interface and starts an empty helper list. It is only
        /// reached from an add accessor, under the instance lock, when m_ConnectionPoint is null.
        /// It assigns a new list over whatever was there, so it must only run when no helpers are
        /// registered; this holds because remove clears the connection point and the list together.
        /// If the constructor was given null, the FindConnectionPoint call below throws
        /// NullReferenceException.
        /// </summary>
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tempConnectionPoint = null;
            // The interface identifier of the event interface, built from a fixed 16-byte array.
            // FindConnectionPoint takes it by ref, so it has to be a local variable.
            System.Guid g = new System.Guid(new byte[16] {
                        200,
                        33,
                        212,
                        167,
                        77,
                        252,
                        143,
                        72,
                        170,
                        97,
                        79,
                        236,
                        84,
                        26,
                        87,
                        184});
            // If the container does not offer a connection point for this identifier, the failing
            // result surfaces as an exception. In that case neither field below is assigned,
            // m_ConnectionPoint stays null, and the next += tries the lookup again.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out tempConnectionPoint);
            // The field is set only after the lookup succeeds, so a non-null m_ConnectionPoint
            // always means a usable connection point plus the list created on the next line.
            this.m_ConnectionPoint = tempConnectionPoint;
            // The list is created last, so a failed lookup leaves both fields in their earlier
            // state.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Each += advises a separate helper on the shared connection point and stores the handler
        /// in that helper's OnBeginDraw field; each -= undoes one such registration. The remaining
        /// events in this class repeat this same add/remove code, differing only in which helper
        /// field they read and write.
        /// </summary>
        public event IAdViewerEvents_OnBeginDrawEventHandler OnBeginDraw {
            add {
                // Every event's add and remove lock the same object because they share the list
                // and the connection point. Without the lock, two first subscriptions on different
                // threads could both run Init, and the second would replace the list that already
                // held the first one's helper.
                lock (this) {
                    // The lookup is deferred until a handler is actually attached. The same test
                    // also redoes it after a remove released the connection point.
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    // A new helper is made even when the same handler is added again. Adding one
                    // delegate twice therefore gives two helpers with two cookies, and it takes
                    // two -= calls to remove both.
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    // Advise registers the helper with the COM source and returns the cookie that
                    // identifies this registration. If Advise throws, the helper never reaches the
                    // list, so the list matches what was actually advised.
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    // The cookie is the only way back to this registration. The remove accessor
                    // passes it to Unadvise, so it must be stored on the helper that goes into the
                    // list.
                    _SinkHelper.m_dwCookie = cookie;
                    // Only this event's field is set on the helper. The remove accessors of other
                    // events skip it because their own field on it is left unset by this code.
                    _SinkHelper.m_OnBeginDrawDelegate = value;
                    // The list entry keeps the helper reachable from managed code and is the only
                    // place a later -= looks for it.
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    // A null list means nothing is currently subscribed on any event. Removing a
                    // handler in that state does nothing and throws nothing, just like -= on an
                    // ordinary event with no match.
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    // The count is taken before the loop. Every path that removes an item breaks
                    // right after it, so this stale count is never used to index past the shrunk
                    // list.
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // The null test skips helpers made for other events. Delegate Equals
                        // compares target and method, so a new delegate for the same method on the
                        // same object still matches. For example, with [BeginDraw h1, EndDraw h2,
                        // BeginDraw h1], removing h1 here matches index 0 only and leaves [EndDraw
                        // h2, BeginDraw h1].
                        if (((_SinkHelper.m_OnBeginDrawDelegate != null) 
                                    && _SinkHelper.m_OnBeginDrawDelegate.Equals(value))) {
                            // The entry leaves the list before Unadvise runs. If Unadvise throws,
                            // the helper is already gone from the list and the exception passes
                            // out through the released lock.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // This stops the COM source from calling this helper, using the cookie
                            // that Advise returned for it.
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            // len is the count from before the removal. With len 3, two helpers
                            // remain and the connection point is kept. With len 1, the list is now
                            // empty, so the connection point is released below.
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                // Drops the runtime wrapper's reference to the connection point.
                                // The container field is left alone so a later += can look the
                                // connection point up again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                // Both fields are reset together. That keeps the rule Init relies
                                // on: a null connection point means an empty or absent list, so
                                // the next += starts fresh.
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Same flow as OnBeginDraw, using the helper's OnEndDraw field. An OnEndDraw subscription
        /// takes its own Advise slot and cookie even if OnBeginDraw already has helpers, so the
        /// list grows by one entry per += on any event.
        /// </summary>
        public event IAdViewerEvents_OnEndDrawEventHandler OnEndDraw {
            add {
                lock (this) {
                    // True on the very first subscription of any kind, and again after any event's
                    // -= removed the last remaining helper.
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnEndDrawDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    // Counts helpers of every event, not just OnEndDraw. With one OnBeginDraw and
                    // one OnEndDraw helper, len is 2, so removing the OnEndDraw one keeps the
                    // connection point for the other.
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnEndDrawDelegate != null) 
                                    && _SinkHelper.m_OnEndDrawDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Registers and unregisters OnMouseMove handlers through the helper's OnMouseMove field,
        /// with the same lock, lazy lookup and per-subscription cookie as the events above. Each +=
        /// costs one Advise call on the COM source and each matching -= costs one Unadvise.
        /// </summary>
        public event IAdViewerEvents_OnMouseMoveEventHandler OnMouseMove {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    // The handler is attached after Advise has returned, on a helper that is
                    // already registered with the source.
                    _SinkHelper.m_OnMouseMoveDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Only the first matching helper is taken. If the same handler was added
                        // three times, three separate -= calls are needed to unadvise all three
                        // registrations.
                        if (((_SinkHelper.m_OnMouseMoveDelegate != null) 
                                    && _SinkHelper.m_OnMouseMoveDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnLButtonDown uses the same pattern with the helper's OnLButtonDown field. Subscribing
        /// and then unsubscribing the same handler leaves the list at its earlier size. If that
        /// pair was the only subscription, it also ends with the connection point released and both
        /// fields null.
        /// </summary>
        public event IAdViewerEvents_OnLButtonDownEventHandler OnLButtonDown {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnLButtonDownDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    // Also covers -= on this event when only other events ever had handlers and
                    // all of them have since been removed.
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnLButtonDownDelegate != null) 
                                    && _SinkHelper.m_OnLButtonDownDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnLButtonUp follows the same add/remove flow, keyed on the helper's OnLButtonUp field.
        /// Down and up handlers are independent: removing one never touches helpers created for the
        /// other, because the match tests only this event's field.
        /// </summary>
        public event IAdViewerEvents_OnLButtonUpEventHandler OnLButtonUp {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnLButtonUpDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnLButtonUpDelegate != null) 
                                    && _SinkHelper.m_OnLButtonUpDelegate.Equals(value))) {
                            // RemoveAt shifts later entries down by one. For example, removing
                            // index 1 of [a, b, c] yields [a, c], and the break keeps the loop
                            // from reading the shifted slot.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Double-click handlers for the left button go through the helper's OnLButtonDblClick
        /// field, with the same shared lock, list and connection point. A handler passed to -= that
        /// was never added leaves everything as it was once the loop runs out.
        /// </summary>
        public event IAdViewerEvents_OnLButtonDblClickEventHandler OnLButtonDblClick {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnLButtonDblClickDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    // With an empty list this count would be 0 and the loop body would never run.
                    // In practice the list is never left empty here, because the last removal sets
                    // it to null instead.
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnLButtonDblClickDelegate != null) 
                                    && _SinkHelper.m_OnLButtonDblClickDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Middle-button press handlers use the helper's OnMButtonDown field and otherwise follow
        /// the shared pattern: lazy Init, one Advise per +=, first-match Unadvise per -=, and a
        /// full reset when the last helper of any event goes.
        /// </summary>
        public event IAdViewerEvents_OnMButtonDownEventHandler OnMButtonDown {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnMButtonDownDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnMButtonDownDelegate != null) 
                                    && _SinkHelper.m_OnMButtonDownDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // The cookie comes from the helper being removed, not from some shared
                            // value, so only this one registration is ended at the source.
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnMButtonUp repeats the pattern with the helper's OnMButtonUp field. Its helpers share
        /// the list with every other event's helpers, so the list count reflects all subscriptions
        /// on this provider.
        /// </summary>
        public event IAdViewerEvents_OnMButtonUpEventHandler OnMButtonUp {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnMButtonUpDelegate = value;
                    // The helper is appended at the end, after any helpers from earlier
                    // subscriptions, and a later -= scans from the start.
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnMButtonUpDelegate != null) 
                                    && _SinkHelper.m_OnMButtonUpDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Middle-button double-click handlers are stored in the helper's OnMButtonDblClick field.
        /// Add and remove run under the instance lock, so they are ordered against every other
        /// event's accessors on the same provider.
        /// </summary>
        public event IAdViewerEvents_OnMButtonDblClickEventHandler OnMButtonDblClick {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnMButtonDblClickDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnMButtonDblClickDelegate != null) 
                                    && _SinkHelper.m_OnMButtonDblClickDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                // Reached only when this helper was the sole registration of any
                                // event, that is when len was 1 before the removal.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Right-button press handlers go through the helper's OnRButtonDown field. Adding a null
        /// handler still advises a helper and stores null, and no later -= can match it, because
        /// the null test skips helpers whose field is null.
        /// </summary>
        public event IAdViewerEvents_OnRButtonDownEventHandler OnRButtonDown {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnRButtonDownDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // A null value passed to -= never matches, since a stored handler must be
                        // non-null to be compared at all.
                        if (((_SinkHelper.m_OnRButtonDownDelegate != null) 
                                    && _SinkHelper.m_OnRButtonDownDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnRButtonUp repeats the shared add/remove flow on the helper's OnRButtonUp field. Each
        /// successful += grows the list by exactly one, and each matching -= shrinks it by one or
        /// sets it to null.
        /// </summary>
        public event IAdViewerEvents_OnRButtonUpEventHandler OnRButtonUp {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnRButtonUpDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnRButtonUpDelegate != null) 
                                    && _SinkHelper.m_OnRButtonUpDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // Unadvise follows the list removal inside the same lock, so no other
                            // accessor can see the list and the source disagree while this runs.
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Right-button double-click handlers are kept in the helper's OnRButtonDblClick field.
        /// Like every event here, it is backed by its own helper per subscription rather than by a
        /// multicast delegate.
        /// </summary>
        public event IAdViewerEvents_OnRButtonDblClickEventHandler OnRButtonDblClick {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnRButtonDblClickDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    // Example: after a += on OnRButtonDblClick and a += on OnMouseMove, len is 2.
                    // Removing the double-click handler breaks at the first branch and the
                    // connection point stays.
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnRButtonDblClickDelegate != null) 
                                    && _SinkHelper.m_OnRButtonDblClickDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Mouse-wheel handlers use the helper's OnMouseWheel field. The provider itself keeps no
        /// per-event count; whether the connection point is released depends only on how many
        /// helpers of all events remain.
        /// </summary>
        public event IAdViewerEvents_OnMouseWheelEventHandler OnMouseWheel {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    // Stored on a helper that Advise has just registered, under the same lock that
                    // a concurrent -= would need.
                    _SinkHelper.m_OnMouseWheelDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnMouseWheelDelegate != null) 
                                    && _SinkHelper.m_OnMouseWheelDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnExecuteURL handlers are registered through the helper's OnExecuteURL field with the
        /// same lazy lookup and cookie handling. The first += on this event may be the one that
        /// performs the connection point lookup, if no other event is currently subscribed.
        /// </summary>
        public event IAdViewerEvents_OnExecuteURLEventHandler OnExecuteURL {
            add {
                lock (this) {
                    // If this lookup throws, the += fails with that exception and no helper is
                    // created or advised.
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnExecuteURLDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnExecuteURLDelegate != null) 
                                    && _SinkHelper.m_OnExecuteURLDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnOverURL follows the shared pattern with the helper's OnOverURL field. A -= must pass a
        /// delegate equal to the one given to +=; a delegate to a different method, or to the same
        /// method on another object, finds no match and nothing changes.
        /// </summary>
        public event IAdViewerEvents_OnOverURLEventHandler OnOverURL {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnOverURLDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // For a multicast delegate, Equals also compares the invocation lists, so
                        // a combined handler removes only a helper that was added with an equal
                        // combined delegate.
                        if (((_SinkHelper.m_OnOverURLDelegate != null) 
                                    && _SinkHelper.m_OnOverURLDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnLeaveURL uses the helper's OnLeaveURL field. Its accessors serialize with those of
        /// OnOverURL and every other event, because all of them lock the same provider instance.
        /// </summary>
        public event IAdViewerEvents_OnLeaveURLEventHandler OnLeaveURL {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnLeaveURLDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnLeaveURLDelegate != null) 
                                    && _SinkHelper.m_OnLeaveURLDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                // Releasing happens while the lock is still held, so no concurrent
                                // += can see a connection point that is about to be released.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Key-press handlers are stored in the helper's OnKeyDown field, with one Advise per
        /// subscription and one Unadvise per matching removal.
        /// </summary>
        public event IAdViewerEvents_OnKeyDownEventHandler OnKeyDown {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnKeyDownDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    // A null list means nothing is subscribed, so there is no connection point to
                    // call Unadvise on either.
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnKeyDownDelegate != null) 
                                    && _SinkHelper.m_OnKeyDownDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnKeyUp repeats the pattern with the helper's OnKeyUp field. Key-down and key-up
        /// subscriptions each hold their own cookie, so removing one leaves the other's
        /// registration at the source untouched.
        /// </summary>
        public event IAdViewerEvents_OnKeyUpEventHandler OnKeyUp {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnKeyUpDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    // The loop stops at the first match, so its cost is at most the number of
                    // helpers across all events, scanned from the start of the list.
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnKeyUpDelegate != null) 
                                    && _SinkHelper.m_OnKeyUpDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnOverObject handlers use the helper's OnOverObject field. This event and OnOverObjectEx
        /// further below store into different helper fields, so a handler added to one cannot be
        /// removed through the other.
        /// </summary>
        public event IAdViewerEvents_OnOverObjectEventHandler OnOverObject {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnOverObjectDelegate = value;
                    // After this call, the list count equals the number of successful += calls
                    // across all events, minus the matching -= calls since the last reset.
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnOverObjectDelegate != null) 
                                    && _SinkHelper.m_OnOverObjectDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnLeaveObject follows the same shared flow, keyed on the helper's OnLeaveObject field.
        /// Removing the last handler here, when no other event has any, releases the connection
        /// point for the whole provider.
        /// </summary>
        public event IAdViewerEvents_OnLeaveObjectEventHandler OnLeaveObject {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnLeaveObjectDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnLeaveObjectDelegate != null) 
                                    && _SinkHelper.m_OnLeaveObjectDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                // Only the wrapper reference held in m_ConnectionPoint is released
                                // here. Helpers already unadvised are simply dropped along with
                                // the list.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Selection handlers go through the helper's OnSelectObject field. Each += advises before
        /// storing the delegate, and each -= removes from the list before calling Unadvise, the
        /// same ordering used by every event here.
        /// </summary>
        public event IAdViewerEvents_OnSelectObjectEventHandler OnSelectObject {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnSelectObjectDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Helpers created by OnSelectObjectEx are skipped here, because this
                        // event's add accessor is the only place in this class that writes
                        // m_OnSelectObjectDelegate.
                        if (((_SinkHelper.m_OnSelectObjectDelegate != null) 
                                    && _SinkHelper.m_OnSelectObjectDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnBeginLoadItem handlers are kept in the helper's OnBeginLoadItem field, using the
        /// shared lock, the lazily found connection point and one cookie per subscription.
        /// </summary>
        public event IAdViewerEvents_OnBeginLoadItemEventHandler OnBeginLoadItem {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnBeginLoadItemDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    // For example, after two += calls on this event with different handlers, len
                    // is 2. Removing either one keeps the connection point for the survivor.
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnBeginLoadItemDelegate != null) 
                                    && _SinkHelper.m_OnBeginLoadItemDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnEndLoadItem repeats the pattern on the helper's OnEndLoadItem field. Subscribing to
        /// both begin and end load events creates two separate helpers and two Advise
        /// registrations, not one helper serving both.
        /// </summary>
        public event IAdViewerEvents_OnEndLoadItemEventHandler OnEndLoadItem {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    // This is the only field set on this new helper; its other event fields are
                    // not assigned here.
                    _SinkHelper.m_OnEndLoadItemDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnEndLoadItemDelegate != null) 
                                    && _SinkHelper.m_OnEndLoadItemDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnShowUiItem uses the helper's OnShowUiItem field with the same add and remove logic,
        /// including the full reset when its helper is the last one of any event.
        /// </summary>
        public event IAdViewerEvents_OnShowUiItemEventHandler OnShowUiItem {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnShowUiItemDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    // A count of 1 can belong to a helper of a different event; then the loop
                    // finds no match and the list stays as it is.
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnShowUiItemDelegate != null) 
                                    && _SinkHelper.m_OnShowUiItemDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnUpdateUiItem follows the shared flow, storing handlers in the helper's OnUpdateUiItem
        /// field. Its removal matches only helpers whose OnUpdateUiItem field holds a delegate
        /// equal to the one passed in.
        /// </summary>
        public event IAdViewerEvents_OnUpdateUiItemEventHandler OnUpdateUiItem {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnUpdateUiItemDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnUpdateUiItemDelegate != null) 
                                    && _SinkHelper.m_OnUpdateUiItemDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // Once this returns, the source no longer holds this helper's
                            // registration, and the helper is no longer in the list.
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnCommand handlers are routed through the helper's OnCommand field. This event and
        /// OnExecuteCommandEx keep separate fields and separate helpers, so each needs its own +=
        /// and -=.
        /// </summary>
        public event IAdViewerEvents_OnCommandEventHandler OnCommand {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    // The delegate is kept on the helper itself; the provider holds no other
                    // reference to the handler apart from the list entry.
                    _SinkHelper.m_OnCommandDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnCommandDelegate != null) 
                                    && _SinkHelper.m_OnCommandDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnInitLoadItem repeats the shared pattern on the helper's OnInitLoadItem field, with a
        /// lazy lookup on the first += and a first-match Unadvise on each -=.
        /// </summary>
        public event IAdViewerEvents_OnInitLoadItemEventHandler OnInitLoadItem {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnInitLoadItemDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnInitLoadItemDelegate != null) 
                                    && _SinkHelper.m_OnInitLoadItemDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            // A len above 1 means other helpers remain, whether they belong to
                            // this event or to any other, so the connection point must stay.
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnUnloadItem uses the helper's OnUnloadItem field. As with every event here, each +=
        /// runs Advise against the COM source at once, inside the lock.
        /// </summary>
        public event IAdViewerEvents_OnUnloadItemEventHandler OnUnloadItem {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnUnloadItemDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnUnloadItemDelegate != null) 
                                    && _SinkHelper.m_OnUnloadItemDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                // Setting the list to null here, rather than clearing it, is what
                                // the remove accessors later test to return early.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnEventGroup handlers are stored in the helper's OnEventGroup field.
        /// OnInternalEventGroup at the end of the class keeps its own field, so the two are
        /// subscribed and removed independently.
        /// </summary>
        public event IAdViewerEvents_OnEventGroupEventHandler OnEventGroup {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    // The helper is already registered with the source when this runs, and the
                    // lock keeps any -= from looking for it until the add has finished.
                    _SinkHelper.m_OnEventGroupDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnEventGroupDelegate != null) 
                                    && _SinkHelper.m_OnEventGroupDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnExecuteCommandEx follows the same add/remove flow, keyed on the helper's
        /// OnExecuteCommandEx field. Duplicate handlers on this event behave like everywhere else:
        /// one helper each, removed one per -=.
        /// </summary>
        public event IAdViewerEvents_OnExecuteCommandExEventHandler OnExecuteCommandEx {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnExecuteCommandExDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Helpers whose OnExecuteCommandEx field was never set by this event's add
                        // accessor are passed over without calling Equals.
                        if (((_SinkHelper.m_OnExecuteCommandExDelegate != null) 
                                    && _SinkHelper.m_OnExecuteCommandExDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnOverObjectEx handlers use the helper's OnOverObjectEx field, separate from the
        /// OnOverObject field used earlier, with the shared lock, list and connection point.
        /// </summary>
        public event IAdViewerEvents_OnOverObjectExEventHandler OnOverObjectEx {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnOverObjectExDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnOverObjectExDelegate != null) 
                                    && _SinkHelper.m_OnOverObjectExDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            // The cookie belongs to this helper's own Advise call, so other
                            // helpers' registrations, including duplicates of the same handler,
                            // stay active.
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnLeaveObjectEx repeats the pattern with the helper's OnLeaveObjectEx field. A += after
        /// a full reset runs Init again and gets a new connection point and an empty list before
        /// advising.
        /// </summary>
        public event IAdViewerEvents_OnLeaveObjectExEventHandler OnLeaveObjectEx {
            add {
                lock (this) {
                    // After an earlier reset the container is still held, so this lookup can
                    // succeed again without building a new provider.
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnLeaveObjectExDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnLeaveObjectExDelegate != null) 
                                    && _SinkHelper.m_OnLeaveObjectExDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnSelectObjectEx handlers go through the helper's OnSelectObjectEx field, with one
        /// Advise per += and a first-match Unadvise per -=, as for the other events.
        /// </summary>
        public event IAdViewerEvents_OnSelectObjectExEventHandler OnSelectObjectEx {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnSelectObjectExDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnSelectObjectExDelegate != null) 
                                    && _SinkHelper.m_OnSelectObjectExDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                // Reached only when len was 1, meaning this helper was the sole
                                // entry, so nothing else still needs the connection point.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// OnInternalEventGroup is the last event and follows the same code as all the others,
        /// storing handlers in the helper's OnInternalEventGroup field.
        /// </summary>
        public event IAdViewerEvents_OnInternalEventGroupEventHandler OnInternalEventGroup {
            add {
                lock (this) {
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    IAdViewerEvents_SinkHelper _SinkHelper = new IAdViewerEvents_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(_SinkHelper, out cookie);
                    _SinkHelper.m_dwCookie = cookie;
                    _SinkHelper.m_OnInternalEventGroupDelegate = value;
                    this.m_aEventSinkHelpers.Add(_SinkHelper);
                }
            }
            remove {
                lock (this) {
                    if ((this.m_aEventSinkHelpers == null)) {
                        return;
                    }
                    int len = this.m_aEventSinkHelpers.Count;
                    for (int i = 0; (i < len); i = (i + 1)) {
                        IAdViewerEvents_SinkHelper _SinkHelper = ((IAdViewerEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((_SinkHelper.m_OnInternalEventGroupDelegate != null) 
                                    && _SinkHelper.m_OnInternalEventGroupDelegate.Equals(value))) {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(_SinkHelper.m_dwCookie);
                            if ((len > 1)) {
                                break;
                            }
                            else {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                // After this, m_ConnectionPoint and m_aEventSinkHelpers are both
                                // null, the same state as a freshly built provider. Only the
                                // container field differs from construction in not being
                                // reassigned.
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Casts the passed object to IConnectionPointContainer; for a COM object the runtime
        /// queries for that interface and throws InvalidCastException if it is missing. A null
        /// argument passes the cast and fails only later, when the first += calls Init. Nothing is
        /// connected here; the lookup waits for the first handler.
        /// </summary>
        public IAdViewerEvents_EventProvider(object container) {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Calls this instance's Finalize method directly, then GC.SuppressFinalize takes the
        /// object off the finalization queue so the runtime does not finalize it again later. This
        /// runs without taking the instance lock used by the event accessors.
        /// </summary>
        public void Dispose() {
            this.Finalize();
            System.GC.SuppressFinalize(this);
        }
    }
}
