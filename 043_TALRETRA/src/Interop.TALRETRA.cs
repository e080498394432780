namespace TALRETRA
{
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    ///Support class for the ITALRETRAXEvents event source.
    ///Helper class that handles the initial ConnectionPoint Advise/Unadvise magic for the user.
    ///</summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ITALRETRAXEvents_SinkHelper : ITALRETRAXEvents
    {
        
        /// <summary>
        ///Delegate to wrap up OnActivate. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnActivateEventHandler m_OnActivateDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnClick. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnClickEventHandler m_OnClickDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnCreate. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnCreateEventHandler m_OnCreateDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnDblClick. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnDblClickEventHandler m_OnDblClickDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnDestroy. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnDestroyEventHandler m_OnDestroyDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnDeactivate. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnDeactivateEventHandler m_OnDeactivateDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnKeyPress. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnKeyPressEventHandler m_OnKeyPressDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnPaint. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnPaintEventHandler m_OnPaintDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnConnect. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnConnectEventHandler m_OnConnectDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnDisConnect. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnDisConnectEventHandler m_OnDisConnectDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnFilePlayEnd. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnFilePlayEndEventHandler m_OnFilePlayEndDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnPlayClick. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnPlayClickEventHandler m_OnPlayClickDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnCallIn. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnCallInEventHandler m_OnCallInDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnCallOut. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnCallOutEventHandler m_OnCallOutDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnHookOff. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnHookOffEventHandler m_OnHookOffDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnHookOn. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnHookOnEventHandler m_OnHookOnDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnRing. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnRingEventHandler m_OnRingDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnRecFile. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnRecFileEventHandler m_OnRecFileDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnNoAnswer. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnNoAnswerEventHandler m_OnNoAnswerDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnLeaveMessage. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnLeaveMessageEventHandler m_OnLeaveMessageDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnFaxFinished. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnFaxFinishedEventHandler m_OnFaxFinishedDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnFlashTransOut. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnFlashTransOutEventHandler m_OnFlashTransOutDelegate;
        
        /// <summary>
        ///Delegate to wrap up OnCallIn1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnCallIn1EventHandler m_OnCallIn1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnCallOut1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnCallOut1EventHandler m_OnCallOut1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnHookOff1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnHookOff1EventHandler m_OnHookOff1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnHookOn1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnHookOn1EventHandler m_OnHookOn1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnRing1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnRing1EventHandler m_OnRing1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnRecFile1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnRecFile1EventHandler m_OnRecFile1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnNoAnswer1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnNoAnswer1EventHandler m_OnNoAnswer1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnLeaveMessage1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnLeaveMessage1EventHandler m_OnLeaveMessage1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnFaxFinished1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnFaxFinished1EventHandler m_OnFaxFinished1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnFlashTransOut1. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnFlashTransOut1EventHandler m_OnFlashTransOut1Delegate;
        
        /// <summary>
        ///Delegate to wrap up OnRealTimeInf. Subscribe to this to get events of this type for a particular object.
        ///</summary>
        public ITALRETRAXEvents_OnRealTimeInfEventHandler m_OnRealTimeInfDelegate;
        
        /// <summary>
        ///Cookie for this sink.
        ///</summary>
        public int m_dwCookie;
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnActivate()
        {
            // An unsubscribed event leaves its field null. Invoking a null delegate would throw a
            // NullReferenceException back into the calling control, so the event is dropped
            // silently instead.
            if ((m_OnActivateDelegate != null))
            {
                // A multicast delegate runs its handlers in subscription order. If one handler
                // throws, the later ones do not run and the exception reaches the event source.
                m_OnActivateDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnClick()
        {
            if ((m_OnClickDelegate != null))
            {
                m_OnClickDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnCreate()
        {
            if ((m_OnCreateDelegate != null))
            {
                m_OnCreateDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnDblClick()
        {
            if ((m_OnDblClickDelegate != null))
            {
                m_OnDblClickDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnDestroy()
        {
            if ((m_OnDestroyDelegate != null))
            {
                // Handlers run while the event source is still inside its own call. Work done here
                // happens before that call returns.
                m_OnDestroyDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnDeactivate()
        {
            if ((m_OnDeactivateDelegate != null))
            {
                m_OnDeactivateDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnKeyPress(ref short a)
        {
            if ((m_OnKeyPressDelegate != null))
            {
                // The handler receives the key code by reference, so a value it assigns is written
                // back through the ref parameter to the control that raised the event. Several
                // handlers chained on this delegate each see the value left by the one before.
                m_OnKeyPressDelegate(ref a);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnPaint()
        {
            if ((m_OnPaintDelegate != null))
            {
                // This takes no arguments. The only effect is running the subscribed handlers, if
                // there are any.
                m_OnPaintDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnConnect(string a)
        {
            if ((m_OnConnectDelegate != null))
            {
                // The single string is passed on as received. An empty or null value is not
                // filtered out here.
                m_OnConnectDelegate(a);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnDisConnect(string a)
        {
            if ((m_OnDisConnectDelegate != null))
            {
                // Mirrors the connect event. The string is forwarded untouched, and nothing
                // happens when no handler is attached.
                m_OnDisConnectDelegate(a);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnFilePlayEnd()
        {
            if ((m_OnFilePlayEndDelegate != null))
            {
                // This takes no arguments. It is ignored when no handler is attached.
                m_OnFilePlayEndDelegate();
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnPlayClick(ref string a, ref string b)
        {
            // The field is read once for the test and again for the call. A handler list changed
            // from another thread between those two reads is not guarded against here.
            if ((m_OnPlayClickDelegate != null))
            {
                // Both strings are passed by reference, so a handler may replace either one and
                // the new value goes back to the caller. With several subscribers, the last
                // assignment wins.
                m_OnPlayClickDelegate(ref a, ref b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnCallIn(string a, string b)
        {
            if ((m_OnCallInDelegate != null))
            {
                // The two strings go to the handler in the same order the control supplied them.
                m_OnCallInDelegate(a, b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnCallOut(string a, string b)
        {
            if ((m_OnCallOutDelegate != null))
            {
                m_OnCallOutDelegate(a, b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnHookOff(string a, string b)
        {
            if ((m_OnHookOffDelegate != null))
            {
                m_OnHookOffDelegate(a, b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnHookOn(string a, string b)
        {
            if ((m_OnHookOnDelegate != null))
            {
                m_OnHookOnDelegate(a, b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnRing(string a, string b)
        {
            if ((m_OnRingDelegate != null))
            {
                m_OnRingDelegate(a, b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnRecFile(string a, string b, string c, int d, int e, string f)
        {
            if ((m_OnRecFileDelegate != null))
            {
                // All six arguments are forwarded in the same order, with no checks. Null strings
                // and any integer values reach the handler exactly as the control sent them.
                m_OnRecFileDelegate(a, b, c, d, e, f);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnNoAnswer(string a, string b)
        {
            if ((m_OnNoAnswerDelegate != null))
            {
                m_OnNoAnswerDelegate(a, b);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnLeaveMessage(string a, string b, string c, int d, string e)
        {
            if ((m_OnLeaveMessageDelegate != null))
            {
                // The five arguments are forwarded in order. A null string from the control
                // reaches the handler as null.
                m_OnLeaveMessageDelegate(a, b, c, d, e);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnFaxFinished(string a, string b, string c, int d, string e, int f)
        {
            if ((m_OnFaxFinishedDelegate != null))
            {
                // The six arguments are forwarded unchanged. Any validation of the integer values
                // is left to the handler.
                m_OnFaxFinishedDelegate(a, b, c, d, e, f);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnFlashTransOut(string a, string b, string c)
        {
            if ((m_OnFlashTransOutDelegate != null))
            {
                // The three strings are forwarded in order with no checks.
                m_OnFlashTransOutDelegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnCallIn1(string a, string b, string c)
        {
            if ((m_OnCallIn1Delegate != null))
            {
                // This is the three-argument counterpart of the two-argument incoming-call event.
                // Each event has its own delegate field, so a subscriber to one form does not
                // receive the other.
                m_OnCallIn1Delegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnCallOut1(string a, string b, string c)
        {
            if ((m_OnCallOut1Delegate != null))
            {
                // This is the three-argument outgoing-call event. It uses a separate field from
                // the two-argument form.
                m_OnCallOut1Delegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnHookOff1(string a, string b, string c)
        {
            if ((m_OnHookOff1Delegate != null))
            {
                // Forwarded as received. Subscribing to the two-argument hook-off event does not
                // deliver this one.
                m_OnHookOff1Delegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnHookOn1(string a, string b, string c)
        {
            if ((m_OnHookOn1Delegate != null))
            {
                // Forwarded as received. It is independent of the two-argument hook-on delegate.
                m_OnHookOn1Delegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnRing1(string a, string b, string c)
        {
            if ((m_OnRing1Delegate != null))
            {
                // Forwarded as received. It is independent of the two-argument ring delegate.
                m_OnRing1Delegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnRecFile1(string a, string b, string c, string d, int e, int f, string g, int h)
        {
            if ((m_OnRecFile1Delegate != null))
            {
                // This is the eight-argument variant of the recording event. Its arguments are
                // forwarded positionally, so the handler's parameter order must match the
                // interface's order exactly.
                m_OnRecFile1Delegate(a, b, c, d, e, f, g, h);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnNoAnswer1(string a, string b, string c)
        {
            if ((m_OnNoAnswer1Delegate != null))
            {
                // Forwarded as received. It is independent of the two-argument no-answer delegate.
                m_OnNoAnswer1Delegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnLeaveMessage1(string a, string b, string c, string d, int e, string f)
        {
            if ((m_OnLeaveMessage1Delegate != null))
            {
                // This variant takes one more leading string than the five-argument form. Handlers
                // for the two forms are not interchangeable.
                m_OnLeaveMessage1Delegate(a, b, c, d, e, f);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnFaxFinished1(string a, string b, string c, string d, int e, string f, int g)
        {
            if ((m_OnFaxFinished1Delegate != null))
            {
                // The seven arguments pass straight through. Strings and integers alternate, so a
                // reordered delegate signature would mismatch silently only where the types happen
                // to agree.
                m_OnFaxFinished1Delegate(a, b, c, d, e, f, g);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnFlashTransOut1(string a, string b, string c, string d)
        {
            if ((m_OnFlashTransOut1Delegate != null))
            {
                // Four strings are forwarded in order. It is independent of the three-argument
                // transfer delegate.
                m_OnFlashTransOut1Delegate(a, b, c, d);
            }
        }
        
        /// <summary>
        ///Calls all subscribed delegates.
        ///</summary>
        public void OnRealTimeInf(string a, string b, string c)
        {
            if ((m_OnRealTimeInfDelegate != null))
            {
                // The three strings are forwarded untouched, and the event is dropped when nothing
                // is subscribed.
                m_OnRealTimeInfDelegate(a, b, c);
            }
        }
        
        /// <summary>
        ///Constructor.
        ///</summary>
        internal ITALRETRAXEvents_SinkHelper()
        {
            // The cookie stays zero until a connection is registered with the event source and a
            // real cookie is stored here. Code that detaches the sink can use zero to tell that
            // nothing was registered.
            this.m_dwCookie = 0;
            // Every delegate starts empty, so each event method below does nothing until a handler
            // is attached to its field.
            this.m_OnActivateDelegate = null;
            this.m_OnClickDelegate = null;
            this.m_OnCreateDelegate = null;
            this.m_OnDblClickDelegate = null;
            this.m_OnDestroyDelegate = null;
            this.m_OnDeactivateDelegate = null;
            this.m_OnKeyPressDelegate = null;
            this.m_OnPaintDelegate = null;
            this.m_OnConnectDelegate = null;
            this.m_OnDisConnectDelegate = null;
            this.m_OnFilePlayEndDelegate = null;
            this.m_OnPlayClickDelegate = null;
            this.m_OnCallInDelegate = null;
            this.m_OnCallOutDelegate = null;
            this.m_OnHookOffDelegate = null;
            this.m_OnHookOnDelegate = null;
            this.m_OnRingDelegate = null;
            this.m_OnRecFileDelegate = null;
            this.m_OnNoAnswerDelegate = null;
            this.m_OnLeaveMessageDelegate = null;
            this.m_OnFaxFinishedDelegate = null;
            this.m_OnFlashTransOutDelegate = null;
            this.m_OnCallIn1Delegate = null;
            this.m_OnCallOut1Delegate = null;
            this.m_OnHookOff1Delegate = null;
            this.m_OnHookOn1Delegate = null;
            this.m_OnRing1Delegate = null;
            this.m_OnRecFile1Delegate = null;
            this.m_OnNoAnswer1Delegate = null;
            this.m_OnLeaveMessage1Delegate = null;
            this.m_OnFaxFinished1Delegate = null;
            this.m_OnFlashTransOut1Delegate = null;
            this.m_OnRealTimeInfDelegate = null;
        }
    }
}
