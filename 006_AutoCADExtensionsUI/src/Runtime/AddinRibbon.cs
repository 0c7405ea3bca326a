/*
 * Builds one ribbon panel from an add-in's methods that carry a ribbon-button attribute and places
 * it on the tabs the assembly declares. CreateRibbon finds or creates those tabs, adds the lazily
 * built panel to active tabs at once, and adds it to the others when they are activated.
 * CreateAddinPanel sorts the methods, groups them into row panels through CreatePanels and puts
 * slide-out buttons after a panel break; CreateRibbonButton wires each button to a command or a
 * reflection call. Dispose detaches the panel and handlers from the tabs of the last CreateRibbon,
 * which calls it first so it can be rerun.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Reflection;
using AutoCAD.Extensions.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Ribbon;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using Exception = System.Exception;

namespace AutoCAD.Extensions.UI.Runtime
{
    public class AddinRibbon : IDisposable
    {
        private readonly AutoCADAddin _addin;
        private RibbonPanel _addinPanel;

        /// <summary>
        /// For example, an assembly whose simple name is Tools gives the panel id id_Tools.
        /// </summary>
        public string AddinPanelId => "id_" + _addin.AddinAssembly.GetName().Name;

        /// <summary>
        /// Built on first access. CreateRibbon clears the field so that the next access rebuilds
        /// the panel.
        /// </summary>
        public RibbonPanel AddinPanel => _addinPanel ?? (_addinPanel = CreateAddinPanel());

        private IEnumerable<RibbonTab> AddinTabs { get; set; } = Enumerable.Empty<RibbonTab>();

        /// <summary>
        /// When the assembly declares no tab attribute, the add-in's default tab is the only entry.
        /// </summary>
        public IEnumerable<AddinTabAttribute> AddinTabIds => _addin.AddinAssembly.GetAddinTabIds().DefaultIfEmpty(_addin.DefaultAddinTabId);

        public AddinRibbon(AutoCADAddin addin)
        {
            _addin = addin;
        }

        private void AddPanel(RibbonTab tab, RibbonPanel panel)
        {
            // A tab can be activated many times and CreateRibbon can run again, so this check
            // keeps the panel from being added twice.
            if (!tab.Panels.Contains(panel)) tab.Panels.Add(panel);
        }

        /// <summary>
        /// Stays subscribed after the first activation; AddPanel makes later activations harmless.
        /// </summary>
        private void AddinTabActivated(object sender, EventArgs e) => AddPanel((RibbonTab)sender, AddinPanel);

        private RibbonPanel CreateAddinPanel()
        {
            var panelSource = new RibbonPanelSource
            {
                Title = _addin.AddinAssembly.GetAddinName(),
                Id = AddinPanelId
            };

            // Only public methods of exported types with exactly one button attribute become
            // buttons, and they are sorted by that attribute's Index.
            var methods = from type in _addin.AddinAssembly.ExportedTypes
                          from method in type.GetMethods()
                          where method.GetCustomAttributes<AbstractRibbonButtonAttribute>().Count() == 1
                          orderby method.GetCustomAttribute<AbstractRibbonButtonAttribute>()
                          select method;

            var normalMethods = methods.Where(m => !m.GetCustomAttribute<AbstractRibbonButtonAttribute>().InSlideOut).ToArray();

            foreach (var rowPanel in CreatePanels(normalMethods))
            {
                panelSource.Items.Add(rowPanel);
            }

            var slideOutMethods = methods.Where(m => m.GetCustomAttribute<AbstractRibbonButtonAttribute>().InSlideOut).ToArray();
            // Items after a RibbonPanelBreak go into the panel's slide-out area, so the break is
            // added only when there are slide-out buttons.
            if (slideOutMethods.Any())
            {
                panelSource.Items.Add(new RibbonPanelBreak());

                foreach (var rowPanel in CreatePanels(slideOutMethods))
                {
                    panelSource.Items.Add(rowPanel);
                }
            }

            return new RibbonPanel
            {
                Source = panelSource
            };
        }

        public virtual void CreateRibbon()
        {
            // A new panel, with the images of the current theme, takes the place of the one shown.
            Dispose();
            _addinPanel = null;

            // Collects the existing ribbon tabs whose id matches any declared tab, built-in or
            // not. A built-in id that is not already on the ribbon is never created.
            var addedTabs = RibbonServices.RibbonPaletteSet.RibbonControl.Tabs
                .Where(existing => AddinTabIds.Any(declared => existing.Id == declared.AddinTabId)).ToHashSet();

            foreach (var notBuiltin in AddinTabIds.Where(id => !id.IsBuiltin))
            {
                var tab = addedTabs.FirstOrDefault(t => t.Id == notBuiltin.AddinTabId);
                // A missing tab that is not built-in is created with the declared title and added
                // to the ribbon.
                if (tab == null)
                {
                    tab = new RibbonTab() { Id = notBuiltin.AddinTabId, Title = notBuiltin.AddinTabTitle };
                    RibbonServices.RibbonPaletteSet.RibbonControl.Tabs.Add(tab);
                }

                addedTabs.Add(tab);
            }

            foreach (var tab in addedTabs)
            {
                // An inactive tab receives the panel only when the user switches to it.
                if (tab.IsActive) AddPanel(tab, AddinPanel);
                else tab.Activated += AddinTabActivated;
            }

            // Remembered so that Dispose detaches exactly these tabs.
            AddinTabs = addedTabs;
        }

        /// <summary>
        /// Groups buttons into row panels, with a row break after each button so the buttons stack.
        /// A new row panel starts before a button whose size differs from the previous one, before
        /// any Large button, and after three buttons. For example, sizes Standard, Standard,
        /// Standard, Standard, Large, Standard give [S,S,S], [S], [L], [S]. A button that fails to
        /// build is logged and skipped without changing size or count. An empty array still yields
        /// one empty row panel.
        /// </summary>
        private IEnumerable<RibbonRowPanel> CreatePanels(MethodInfo[] commands)
        {
            var panels = new List<RibbonRowPanel>();
            var panel = new RibbonSubPanelSource();

            var size = RibbonItemSize.Standard;
            var count = 0;
            for (var i = 0; i < commands.Length; i++)
            {
                try
                {
                    var button = CreateRibbonButton(commands[i]);
                    // The first button never starts a new row panel, so the initial value of size
                    // has no effect.
                    if (i > 0)
                        if (button.Size != size || button.Size == RibbonItemSize.Large || count == 3)
                        {
                            panels.Add(new RibbonRowPanel { Source = panel });
                            panel = new RibbonSubPanelSource();
                            count = 0;
                        }
                    panel.Items.Add(button);
                    count++;
                    panel.Items.Add(new RibbonRowBreak());

                    size = button.Size;
                }
                catch (Exception e)
                {
                    _addin.Logger.Error(e, "Error creating button for {addinCommand}", commands[i]);
                }
            }

            panels.Add(new RibbonRowPanel { Source = panel });
            return panels;
        }


        private RibbonButton CreateRibbonButton(MethodInfo addinCommand)
        {
            var ribbonButtonAttribute = addinCommand.GetCustomAttribute<AbstractRibbonButtonAttribute>();


            var button = ribbonButtonAttribute.CreateToggleButton ? new RibbonToggleButton() : new RibbonButton();
            button.Text = ribbonButtonAttribute.GetText();
            button.ShowText = ribbonButtonAttribute.ShowText;
            button.HelpSource = ribbonButtonAttribute.GetHelpSource();

            button.ToolTip = new RibbonToolTip
            {
                Title = ribbonButtonAttribute.GetText(),
                Content = ribbonButtonAttribute.GetToolTip(),
                IsHelpEnabled = button.HelpSource != null
            };


            // In a dark theme the dark image is used, falling back to the light one when the dark
            // getter returns null.
            button.LargeImage = (ApplicationExtensions.IsDarkTheme)
                ? ribbonButtonAttribute.GetLargeImageDark(_addin.Logger) ??
                  ribbonButtonAttribute.GetLargeImage(_addin.Logger)
                : ribbonButtonAttribute.GetLargeImage(_addin.Logger);

            button.Image = (ApplicationExtensions.IsDarkTheme)
                ? ribbonButtonAttribute.GetSmallImageDark(_addin.Logger) ??
                  ribbonButtonAttribute.GetSmallImage(_addin.Logger)
                : ribbonButtonAttribute.GetSmallImage(_addin.Logger);

            button.ShowImage = ribbonButtonAttribute.ShowImage;
            button.Size = ribbonButtonAttribute.Size;
            button.Orientation = ribbonButtonAttribute.Orientation;



            if (!ribbonButtonAttribute.CreateToggleButton)
            {
                // A method with CommandMethod runs through the command line by its global name; a
                // method without it is invoked directly.
                var commandAttribute = addinCommand.GetCustomAttribute<CommandMethodAttribute>();
                if (commandAttribute != null)
                {
                    button.CommandHandler = new RibbonCommandHandler(() =>
                    {
                        // The two escape characters cancel any command in progress, and the
                        // trailing space ends the name as Enter would. The flags activate the
                        // document, do not wrap up an inactive document, and echo the command.
                        Application.DocumentManager.CurrentDocument.SendStringToExecute(
                            "\x1b\x1b" + commandAttribute.GlobalName + " ", true, false, true);
                    });
                    ((RibbonToolTip)button.ToolTip).Command = commandAttribute.GlobalName;
                }
                else
                {
                    button.CommandHandler = new RibbonCommandHandler(() =>
                    {
                        // Prevent ES hang later: https://www.theswamp.org/index.php?topic=55350.msg738469#msg738469
                        using (Application.DocumentManager.CurrentDocument.LockDocument())
                        {
                            try
                            {
                                // Invoked on the add-in object with no arguments, so the method
                                // must take no parameters. Exceptions arrive wrapped by reflection
                                // and are written to the command line instead of reaching the
                                // ribbon.
                                addinCommand.Invoke(_addin, new object[0]);
                            }
                            catch (Exception e)
                            {
                                Application.DocumentManager.CurrentDocument.Editor.WriteMessage(e.ToString());
                            }

                        }
                    });
                }
            }
            else
            {
                ((RibbonToggleButton)button).CheckStateChanged += (sender, e) =>
                {
                    try
                    {
                        // A toggle method is called on every check change, with the new IsChecked
                        // value as its single argument and without a document lock.
                        addinCommand.Invoke(_addin, new object[] { button.IsChecked });
                    }
                    catch (Exception exception)
                    {
                        Application.DocumentManager.CurrentDocument.Editor.WriteMessage(exception.ToString());
                    }
                };
            }

            return button;
        }

        /// <summary>
        /// Detaches from the tabs of the last CreateRibbon. Before any CreateRibbon the list is
        /// empty and nothing happens.
        /// </summary>
        public void Dispose()
        {
            foreach (var tab in AddinTabs)
            {
                tab.Activated -= AddinTabActivated;
                tab.Panels.Remove(AddinPanel);
            }
        }
    }
}
