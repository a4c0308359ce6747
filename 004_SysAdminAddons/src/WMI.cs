/*
 * Relays management queries and their results between a requesting party and a handling party
 * through three request/completion event pairs: property queries, single numeric values and
 * hardware listings. Each *Async method invokes the handlers subscribed to its private delegate
 * field and does nothing when there are none. A request reaches only handlers already attached,
 * and a result reaches only completion handlers already attached.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class WMI
    {
        #region Delegates

        /// <summary>
        /// Params is an untyped IList passed through as is, so the element types expected depend
        /// entirely on the subscriber.
        /// </summary>
        public delegate void GetPropertiesEventHandler(string ComputerName, string QueryString, System.Collections.IList Params);

        public delegate void GetPropertiesCompletedEventHandler(List<ListItem> lst);

        public delegate void LoadValueEventHandler(string ComputerName, string Type, string Name);

        /// <summary>
        /// The loaded value arrives as a long, so the handler that raises completion must fit its
        /// result into that range.
        /// </summary>
        public delegate void LoadValueCompletedEventHandler(long Value);

        public delegate void GetHardwareEventHandler(string ComputerName, string DeviceType);

        /// <summary>
        /// Results come back as a list of lists of ListItem. This class does not inspect, copy or
        /// flatten them.
        /// </summary>
        public delegate void GetHardwareCompletedEventHandler(List<List<ListItem>> lst);

        #endregion

        #region Events

        /// <summary>
        /// A private multicast delegate backs each event, so only this class can raise it, through
        /// the matching *Async method.
        /// </summary>
        private GetPropertiesEventHandler GetPropertiesEvent;
        public event GetPropertiesEventHandler GetProperties
        {
            add { GetPropertiesEvent += value; }
            remove { GetPropertiesEvent -= value; }
        }

        private GetPropertiesCompletedEventHandler GetPropertiesCompletedEvent;
        public event GetPropertiesCompletedEventHandler GetPropertiesCompleted
        {
            add { GetPropertiesCompletedEvent += value; }
            remove { GetPropertiesCompletedEvent -= value; }
        }

        private LoadValueEventHandler LoadValueEvent;
        public event LoadValueEventHandler LoadValue
        {
            add { LoadValueEvent += value; }
            remove { LoadValueEvent -= value; }
        }

        private LoadValueCompletedEventHandler LoadValueCompletedEvent;
        public event LoadValueCompletedEventHandler LoadValueCompleted
        {
            add { LoadValueCompletedEvent += value; }
            remove { LoadValueCompletedEvent -= value; }
        }

        private GetHardwareEventHandler GetHardwareEvent;
        public event GetHardwareEventHandler GetHardware
        {
            add { GetHardwareEvent += value; }
            remove { GetHardwareEvent -= value; }
        }

        private GetHardwareCompletedEventHandler GetHardwareCompletedEvent;
        public event GetHardwareCompletedEventHandler GetHardwareCompleted
        {
            add { GetHardwareCompletedEvent += value; }
            remove { GetHardwareCompletedEvent -= value; }
        }

        #endregion

        #region Async Calls

        /// <summary>
        /// Handlers run synchronously, in subscription order, before this returns. An exception in
        /// one handler skips the rest and propagates to the caller.
        /// </summary>
        public void GetPropertiesAsync(string ComputerName, string QueryString, System.Collections.IList Params)
        {
            if (GetPropertiesEvent != null)
            {
                GetPropertiesEvent(ComputerName, QueryString, Params);
            }
        }

        public void GetPropertiesCompletedAsync(List<ListItem> lst)
        {
            if (GetPropertiesCompletedEvent != null)
            {
                GetPropertiesCompletedEvent(lst);
            }
        }

        public void LoadValueAsync(string ComputerName, string Type, string Name)
        {
            if (LoadValueEvent != null)
            {
                LoadValueEvent(ComputerName,Type, Name);
            }
        }

        public void LoadValueCompletedAsync(long Value)
        {
            if (LoadValueCompletedEvent != null)
            {
                LoadValueCompletedEvent(Value);
            }
        }

        public void GetHardwareAsync(string ComputerName, string DeviceType)
        {
            if (GetHardwareEvent != null)
            {
                GetHardwareEvent(ComputerName, DeviceType);
            }
        }

        /// <summary>
        /// The nested list reference is shared by all handlers, so changes made by one handler are
        /// visible to the next.
        /// </summary>
        public void GetHardwareCompletedAsync(List<List<ListItem>> lst)
        {
            if (GetHardwareCompletedEvent != null)
            {
                GetHardwareCompletedEvent(lst);
            }
        }
        #endregion
    }
}
