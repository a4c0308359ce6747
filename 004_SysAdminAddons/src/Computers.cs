/*
 * Carries computer operations between two parties as pairs of events. Each XxxAsync method raises
 * a request event with its arguments: a search value and sort order, a guid, properties or a
 * computer name. Each XxxCompletedAsync method raises the matching completed event with the
 * outcome. The class keeps no state and does not link a completion to the request that caused it,
 * so when several requests of one kind are pending, the replies can be told apart only by their
 * payload. Invocation is synchronous, and with no subscribers each method simply returns.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using System.Collections.Generic;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class Computers
    {
        public Computers()
        { 
        }

        /// <summary>
        /// Value and Sort are passed on unchanged, including null or empty strings; any meaning or
        /// validation belongs to the GetComputers subscriber.
        /// </summary>
        public delegate void GetComputersEventHandler(String Value, String Sort);
        public delegate void GetComputersCompletedEventHandler(List<ComputersListItem> lst);

        public event GetComputersEventHandler GetComputers;

        public event GetComputersCompletedEventHandler GetComputersCompleted;

        public void GetComputersAsync(String Value, String Sort)
        {
            if (GetComputers != null)
            {
                GetComputers(Value, Sort);
            }
        }

        public void GetComputersCompletedAsync(List<ComputersListItem> lst)
        {
            if (GetComputersCompleted != null)
            {
                GetComputersCompleted(lst);
            }
        }

        public delegate void GetComputerPropertiesEventHandler(String Guid);
        public delegate void GetComputerPropertiesCompletedEventHandler(ComputerProperties cp);

        public event GetComputerPropertiesEventHandler GetComputerProperties;

        public event GetComputerPropertiesCompletedEventHandler GetComputerPropertiesCompleted;

        /// <summary>
        /// Computers are addressed by a guid string here and in the set and delete calls, whereas
        /// IsOnline takes a computer name instead.
        /// </summary>
        public void GetComputerPropertiesAsync(String Guid)
        {
            if (GetComputerProperties != null)
            {
                GetComputerProperties(Guid);
            }
        }

        public void GetComputerPropertiesCompletedAsync(ComputerProperties cp)
        {
            if (GetComputerPropertiesCompleted != null)
            {
                GetComputerPropertiesCompleted(cp);
            }
        }

        public delegate void SetComputerPropertiesEventHandler(String Guid, ComputerProperties cp);
        public delegate void SetComputerPropertiesCompletedEventHandler();

        public event SetComputerPropertiesEventHandler SetComputerProperties;

        public event SetComputerPropertiesCompletedEventHandler SetComputerPropertiesCompleted;

        public void SetComputerPropertiesAsync(String Guid, ComputerProperties cp)
        {
            if (SetComputerProperties != null)
            {
                SetComputerProperties(Guid, cp);
            }
        }

        /// <summary>
        /// Like DeleteComputerCompleted, this completion carries no arguments, so the success or
        /// failure of the write cannot be reported through it.
        /// </summary>
        public void SetComputerPropertiesCompletedAsync()
        {
            if (SetComputerPropertiesCompleted != null)
            {
                SetComputerPropertiesCompleted();
            }
        }

        public delegate void DeleteComputerEventHandler(String Guid);
        public delegate void DeleteComputerCompletedEventHandler();

        public event DeleteComputerEventHandler DeleteComputer;

        public event DeleteComputerCompletedEventHandler DeleteComputerCompleted;

        public void DeleteComputerAsync(String Guid)
        {
            if (DeleteComputer != null)
            {
                DeleteComputer(Guid);
            }
        }

        public void DeleteComputerCompletedAsync()
        {
            if (DeleteComputerCompleted != null)
            {
                DeleteComputerCompleted();
            }
        }

        public delegate void IsOnlineEventHandler(String ComputerName);
        public delegate void IsOnlineCompletedEventHandler(ListItem li);

        public event IsOnlineEventHandler IsOnline;

        public event IsOnlineCompletedEventHandler IsOnlineCompleted;

        public void IsOnlineAsync(String ComputerName)
        {
            if (IsOnline != null)
            {
                IsOnline(ComputerName);
            }
        }

        /// <summary>
        /// The ListItem is the only data returned. The computer name sent with IsOnline is not
        /// kept, so a subscriber awaiting several answers must identify each one from the
        /// ListItem's contents.
        /// </summary>
        public void IsOnlineCompletedAsync(ListItem li)
        {
            if (IsOnlineCompleted != null)
            {
                IsOnlineCompleted(li);
            }
        }

        /// <summary>
        /// The group count takes one string and returns an int. This request instead takes two
        /// strings, and its answer arrives as a ListItem rather than as a number.
        /// </summary>
        public delegate void GetComputersCountEventHandler(String Name, String Value);
        public delegate void GetComputersCountCompletedEventHandler(ListItem Value);

        public event GetComputersCountEventHandler GetComputersCount;

        public event GetComputersCountCompletedEventHandler GetComputersCountCompleted;

        public void GetComputersCountAsync(String Name, String Value)
        {
            if (GetComputersCount != null)
            {
                GetComputersCount(Name, Value);
            }
        }

        public void GetComputersCountCompletedAsync(ListItem Value)
        {
            if (GetComputersCountCompleted != null)
            {
                GetComputersCountCompleted(Value);
            }
        }

    }
}
