/*
 * Serves as the single hub a host and an add-on share. The constructor creates one object per
 * area, and each of those objects exposes its own pairs of request and completion events. This
 * class adds pairs of its own for the busy indicator and for reading and writing a configuration
 * string. Every raising method checks for subscribers and returns without effect if there are
 * none, so a call made before the other side subscribes is lost. Handlers run inside the raising
 * call, so any exception they throw reaches whoever called it.
 */
using System;
using System.Windows;
using System.Windows.Browser;
using System.Windows.Controls;
using SysAdmin.Types;

namespace SysAdmin.Addons
{
    public class Addon
    {
        private Computers _Computers;
        private Users _Users;
        private Groups _Groups;
        private Containers _Containers;
        private ActiveDirectory _ActiveDirectory;
        private WMI _WMI;

        public delegate void HideAddonBusyEventHandler();
        public event HideAddonBusyEventHandler HideAddonBusy;

        public delegate void ShowAddonBusyEventHandler(String Title);
        public event ShowAddonBusyEventHandler ShowAddonBusy;

        /// <summary>
        /// All six area objects exist as soon as the Addon is built, so each property returns a
        /// live object until a setter replaces it.
        /// </summary>
        public Addon()
        {
            Computers = new Computers();
            Users = new Users();
            Groups = new Groups();
            Containers = new Containers();
            ActiveDirectory = new ActiveDirectory();
            WMI = new WMI();
        }

        /// <summary>
        /// Replacing an area object through any of these setters does not move subscriptions.
        /// Handlers attached to the old instance stay with it, so both sides must subscribe again
        /// on the new one. The setters also accept null without any check.
        /// </summary>
        public Computers Computers
        {
            get
            {
                return _Computers;
            }
            set
            {
                _Computers = value;
            }
        }

        public Users Users
        {
            get
            {
                return _Users;
            }
            set
            {
                _Users = value;
            }
        }

        public Groups Groups
        {
            get
            {
                return _Groups;
            }
            set
            {
                _Groups = value;
            }
        }

        public Containers Containers
        {
            get
            {
                return _Containers;
            }
            set
            {
                _Containers = value;
            }
        }

        public ActiveDirectory ActiveDirectory
        {
            get
            {
                return _ActiveDirectory;
            }
            set
            {
                _ActiveDirectory = value;
            }
        }

        public WMI WMI
        {
            get
            {
                return _WMI;
            }
            set
            {
                _WMI = value;
            }
        }

        /// <summary>
        /// Each call raises exactly one HideAddonBusy, matching the ShowAddonBusy raised by
        /// AddonLoadBegin. Nothing counts calls, so two begins followed by one completion still
        /// produce a single hide.
        /// </summary>
        public void AddonLoadCompleted()
        {
            if (HideAddonBusy != null)
            {
                HideAddonBusy();
            }
        }

        public void AddonLoadBegin(String Title)
        {
            if (ShowAddonBusy != null)
            {
                ShowAddonBusy(Title);
            }
        }

        public delegate void GetConfigEventHandler();
        public delegate void GetConfigCompletedEventHandler(String cfg);

        public event GetConfigEventHandler GetConfig;

        public event GetConfigCompletedEventHandler GetConfigCompleted;

        /// <summary>
        /// GetConfig carries no argument. The configuration comes back only when someone calls
        /// GetConfigCompletedAsync with the string, and nothing here ties that reply to this
        /// request.
        /// </summary>
        public void GetConfigAsync()
        {
            if (GetConfig != null)
            {
                GetConfig();
            }
        }

        public void GetConfigCompletedAsync(string cfg)
        {
            if (GetConfigCompleted != null)
            {
                GetConfigCompleted(cfg);
            }
        }

        public delegate void SetConfigEventHandler(string cfg);
        public delegate void SetConfigCompletedEventHandler();

        public event SetConfigEventHandler SetConfig;

        public event SetConfigCompletedEventHandler SetConfigCompleted;

        /// <summary>
        /// This mirrors the read path: the string goes out on SetConfig, and SetConfigCompleted
        /// carries nothing, so no success or failure flows back through this class.
        /// </summary>
        public void SetConfigAsync(string cfg)
        {
            if (SetConfig != null)
            {
                SetConfig(cfg);
            }
        }

        public void SetConfigCompletedAsync()
        {
            if (SetConfigCompleted != null)
            {
                SetConfigCompleted();
            }
        }

    }
}
