/*
 * Declares the contract each add-on implements: descriptive text properties and an initializer
 * returning its UI.
 */
using System;
using System.Windows;

namespace SysAdmin.Addons
{
    public interface IAddon
    {
        string Name { get; }

        string Description { get; }

        string Version { get; }

        string Author { get; }

        /// <summary>
        /// Because the Addon is passed by ref, an implementation can replace the caller's variable,
        /// not just change the object it points to.
        /// </summary>
        System.Windows.Controls.UserControl Initialize(ref Addon addon);
    }
}
