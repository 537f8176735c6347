using System;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

namespace VisualTrader70
{
    [Guid("94D624D9-C3A0-4F54-928F-A6D108985F5F")]
    [ClassInterface(ClassInterfaceType.None)]
    [DesignerGenerated()]
    [ComClass("94D624D9-C3A0-4F54-928F-A6D108985F5F", "5B9C5367-259D-4BEF-BC11-414C4F492357", "42A20DF2-018A-4236-95A6-EE7BAC55702A")]
    public partial class mdiMain : frmDirectX, mdiMain._mdiMain, VTBase70.INSMouseForm, VTBase70.IVTMDIMainUI, VTBase70.IVTEXE
    {
        public virtual ToolStripSeparator mnuViewSeparator {
            get => _mnuViewSeparator;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuViewSeparator = value;
        }

        public virtual ToolStripMenuItem mnuViewPlaybackFeature {
            get => _mnuViewPlaybackFeature;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewPlaybackFeature_Click);
                if (_mnuViewPlaybackFeature != null)
                {
                    _mnuViewPlaybackFeature.Click -= handler;
                }

                _mnuViewPlaybackFeature = value;
                if (_mnuViewPlaybackFeature != null)
                {
                    _mnuViewPlaybackFeature.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewPatternsFeature {
            get => _mnuViewPatternsFeature;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewPatternsFeature_Click);
                if (_mnuViewPatternsFeature != null)
                {
                    _mnuViewPatternsFeature.Click -= handler;
                }

                _mnuViewPatternsFeature = value;
                if (_mnuViewPatternsFeature != null)
                {
                    _mnuViewPatternsFeature.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuView {
            get => _mnuView;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuView = value;
        }

        public virtual ToolStripMenuItem mnuToolsInitializeDatafeed {
            get => _mnuToolsInitializeDatafeed;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuToolsInitializeDatafeed_Click);
                if (_mnuToolsInitializeDatafeed != null)
                {
                    _mnuToolsInitializeDatafeed.Click -= handler;
                }

                _mnuToolsInitializeDatafeed = value;
                if (_mnuToolsInitializeDatafeed != null)
                {
                    _mnuToolsInitializeDatafeed.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuToolsDisconnect {
            get => _mnuToolsDisconnect;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuToolsDisconnect_Click);
                if (_mnuToolsDisconnect != null)
                {
                    _mnuToolsDisconnect.Click -= handler;
                }

                _mnuToolsDisconnect = value;
                if (_mnuToolsDisconnect != null)
                {
                    _mnuToolsDisconnect.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuToolsSeparator1 {
            get => _mnuToolsSeparator1;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuToolsSeparator1 = value;
        }

        public virtual ToolStripMenuItem mnuToolsEnableGeometryServer {
            get => _mnuToolsEnableGeometryServer;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuToolsEnableGeometryServer_Click);
                if (_mnuToolsEnableGeometryServer != null)
                {
                    _mnuToolsEnableGeometryServer.Click -= handler;
                }

                _mnuToolsEnableGeometryServer = value;
                if (_mnuToolsEnableGeometryServer != null)
                {
                    _mnuToolsEnableGeometryServer.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuToolsDisableGeometryServer {
            get => _mnuToolsDisableGeometryServer;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuToolsDisableGeometryServer_Click);
                if (_mnuToolsDisableGeometryServer != null)
                {
                    _mnuToolsDisableGeometryServer.Click -= handler;
                }

                _mnuToolsDisableGeometryServer = value;
                if (_mnuToolsDisableGeometryServer != null)
                {
                    _mnuToolsDisableGeometryServer.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuToolsSeparator2 {
            get => _mnuToolsSeparator2;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuToolsSeparator2 = value;
        }

        public virtual ToolStripMenuItem mnuEditBackupGroupsLocation {
            get => _mnuEditBackupGroupsLocation;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuEditBackupGroupsLocation_Click);
                if (_mnuEditBackupGroupsLocation != null)
                {
                    _mnuEditBackupGroupsLocation.Click -= handler;
                }

                _mnuEditBackupGroupsLocation = value;
                if (_mnuEditBackupGroupsLocation != null)
                {
                    _mnuEditBackupGroupsLocation.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuEditRestoreGroupsLocation {
            get => _mnuEditRestoreGroupsLocation;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuEditRestoreGroupsLocation_Click);
                if (_mnuEditRestoreGroupsLocation != null)
                {
                    _mnuEditRestoreGroupsLocation.Click -= handler;
                }

                _mnuEditRestoreGroupsLocation = value;
                if (_mnuEditRestoreGroupsLocation != null)
                {
                    _mnuEditRestoreGroupsLocation.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuToolsSeparator21 {
            get => _mnuToolsSeparator21;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuToolsSeparator21 = value;
        }

        public virtual ToolStripMenuItem mnuEditResetGroupsLocation {
            get => _mnuEditResetGroupsLocation;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuEditResetGroupsLocation_Click);
                if (_mnuEditResetGroupsLocation != null)
                {
                    _mnuEditResetGroupsLocation.Click -= handler;
                }

                _mnuEditResetGroupsLocation = value;
                if (_mnuEditResetGroupsLocation != null)
                {
                    _mnuEditResetGroupsLocation.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewReset {
            get => _mnuViewReset;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewReset_Click);
                if (_mnuViewReset != null)
                {
                    _mnuViewReset.Click -= handler;
                }

                _mnuViewReset = value;
                if (_mnuViewReset != null)
                {
                    _mnuViewReset.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuToolsSeparator3 {
            get => _mnuToolsSeparator3;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuToolsSeparator3 = value;
        }

        public virtual ToolStripMenuItem mnuViewCheckSpeed {
            get => _mnuViewCheckSpeed;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewCheckSpeed_Click);
                if (_mnuViewCheckSpeed != null)
                {
                    _mnuViewCheckSpeed.Click -= handler;
                }

                _mnuViewCheckSpeed = value;
                if (_mnuViewCheckSpeed != null)
                {
                    _mnuViewCheckSpeed.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuToolsImportPriorSettings {
            get => _mnuToolsImportPriorSettings;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuToolsImportPriorSettings_Click);
                if (_mnuToolsImportPriorSettings != null)
                {
                    _mnuToolsImportPriorSettings.Click -= handler;
                }

                _mnuToolsImportPriorSettings = value;
                if (_mnuToolsImportPriorSettings != null)
                {
                    _mnuToolsImportPriorSettings.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuToolsOptions {
            get => _mnuToolsOptions;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuToolsOptions_Click);
                if (_mnuToolsOptions != null)
                {
                    _mnuToolsOptions.Click -= handler;
                }

                _mnuToolsOptions = value;
                if (_mnuToolsOptions != null)
                {
                    _mnuToolsOptions.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTools {
            get => _mnuTools;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTools_Click);
                if (_mnuTools != null)
                {
                    _mnuTools.Click -= handler;
                }

                _mnuTools = value;
                if (_mnuTools != null)
                {
                    _mnuTools.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpTutorials {
            get => _mnuHelpTutorials;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpTutorials_Click);
                if (_mnuHelpTutorials != null)
                {
                    _mnuHelpTutorials.Click -= handler;
                }

                _mnuHelpTutorials = value;
                if (_mnuHelpTutorials != null)
                {
                    _mnuHelpTutorials.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpContents {
            get => _mnuHelpContents;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpContents_Click);
                if (_mnuHelpContents != null)
                {
                    _mnuHelpContents.Click -= handler;
                }

                _mnuHelpContents = value;
                if (_mnuHelpContents != null)
                {
                    _mnuHelpContents.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpIndicatorsSystems {
            get => _mnuHelpIndicatorsSystems;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpIndicatorsSystems_Click);
                if (_mnuHelpIndicatorsSystems != null)
                {
                    _mnuHelpIndicatorsSystems.Click -= handler;
                }

                _mnuHelpIndicatorsSystems = value;
                if (_mnuHelpIndicatorsSystems != null)
                {
                    _mnuHelpIndicatorsSystems.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpManual0 {
            get => _mnuHelpManual0;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuHelpManual0 = value;
        }

        public virtual ToolStripMenuItem mnuHelpManuals {
            get => _mnuHelpManuals;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuHelpManuals = value;
        }

        public virtual ToolStripMenuItem mnuHelpVisualTraderHome {
            get => _mnuHelpVisualTraderHome;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpVisualTraderHome_Click);
                if (_mnuHelpVisualTraderHome != null)
                {
                    _mnuHelpVisualTraderHome.Click -= handler;
                }

                _mnuHelpVisualTraderHome = value;
                if (_mnuHelpVisualTraderHome != null)
                {
                    _mnuHelpVisualTraderHome.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpTechnicalSupport {
            get => _mnuHelpTechnicalSupport;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpTechnicalSupport_Click);
                if (_mnuHelpTechnicalSupport != null)
                {
                    _mnuHelpTechnicalSupport.Click -= handler;
                }

                _mnuHelpTechnicalSupport = value;
                if (_mnuHelpTechnicalSupport != null)
                {
                    _mnuHelpTechnicalSupport.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpForum {
            get => _mnuHelpForum;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpForum_Click);
                if (_mnuHelpForum != null)
                {
                    _mnuHelpForum.Click -= handler;
                }

                _mnuHelpForum = value;
                if (_mnuHelpForum != null)
                {
                    _mnuHelpForum.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpDalrizaClub {
            get => _mnuHelpDalrizaClub;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpDalrizaClub_Click);
                if (_mnuHelpDalrizaClub != null)
                {
                    _mnuHelpDalrizaClub.Click -= handler;
                }

                _mnuHelpDalrizaClub = value;
                if (_mnuHelpDalrizaClub != null)
                {
                    _mnuHelpDalrizaClub.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelpDalrizaOnTheWeb {
            get => _mnuHelpDalrizaOnTheWeb;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuHelpDalrizaOnTheWeb = value;
        }

        public virtual ToolStripSeparator mnuHelpSeparator2 {
            get => _mnuHelpSeparator2;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuHelpSeparator2 = value;
        }

        public virtual ToolStripMenuItem mnuHelpRegistration {
            get => _mnuHelpRegistration;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpRegistration_Click);
                if (_mnuHelpRegistration != null)
                {
                    _mnuHelpRegistration.Click -= handler;
                }

                _mnuHelpRegistration = value;
                if (_mnuHelpRegistration != null)
                {
                    _mnuHelpRegistration.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuHelpSeparator1 {
            get => _mnuHelpSeparator1;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuHelpSeparator1 = value;
        }

        public virtual ToolStripMenuItem mnuHelpAbout {
            get => _mnuHelpAbout;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuHelpAbout_Click);
                if (_mnuHelpAbout != null)
                {
                    _mnuHelpAbout.Click -= handler;
                }

                _mnuHelpAbout = value;
                if (_mnuHelpAbout != null)
                {
                    _mnuHelpAbout.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuHelp {
            get => _mnuHelp;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuHelp = value;
        }

        public virtual ToolStripMenuItem mnuTestAllShortRun {
            get => _mnuTestAllShortRun;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestAllShortRun_Click);
                if (_mnuTestAllShortRun != null)
                {
                    _mnuTestAllShortRun.Click -= handler;
                }

                _mnuTestAllShortRun = value;
                if (_mnuTestAllShortRun != null)
                {
                    _mnuTestAllShortRun.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestAllFullRun {
            get => _mnuTestAllFullRun;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestAllFullRun_Click);
                if (_mnuTestAllFullRun != null)
                {
                    _mnuTestAllFullRun.Click -= handler;
                }

                _mnuTestAllFullRun = value;
                if (_mnuTestAllFullRun != null)
                {
                    _mnuTestAllFullRun.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestLocaleSetToInternational {
            get => _mnuTestLocaleSetToInternational;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestLocaleSetToInternational_Click);
                if (_mnuTestLocaleSetToInternational != null)
                {
                    _mnuTestLocaleSetToInternational.Click -= handler;
                }

                _mnuTestLocaleSetToInternational = value;
                if (_mnuTestLocaleSetToInternational != null)
                {
                    _mnuTestLocaleSetToInternational.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestLocaleResetToEnglish {
            get => _mnuTestLocaleResetToEnglish;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestLocaleResetToEnglish_Click);
                if (_mnuTestLocaleResetToEnglish != null)
                {
                    _mnuTestLocaleResetToEnglish.Click -= handler;
                }

                _mnuTestLocaleResetToEnglish = value;
                if (_mnuTestLocaleResetToEnglish != null)
                {
                    _mnuTestLocaleResetToEnglish.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuTestSeparator {
            get => _mnuTestSeparator;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuTestSeparator = value;
        }

        public virtual ToolStripMenuItem mnuTestAlerts {
            get => _mnuTestAlerts;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestAlerts_Click);
                if (_mnuTestAlerts != null)
                {
                    _mnuTestAlerts.Click -= handler;
                }

                _mnuTestAlerts = value;
                if (_mnuTestAlerts != null)
                {
                    _mnuTestAlerts.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestChartBook {
            get => _mnuTestChartBook;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestChartBook_Click);
                if (_mnuTestChartBook != null)
                {
                    _mnuTestChartBook.Click -= handler;
                }

                _mnuTestChartBook = value;
                if (_mnuTestChartBook != null)
                {
                    _mnuTestChartBook.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestCharting {
            get => _mnuTestCharting;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestCharting_Click);
                if (_mnuTestCharting != null)
                {
                    _mnuTestCharting.Click -= handler;
                }

                _mnuTestCharting = value;
                if (_mnuTestCharting != null)
                {
                    _mnuTestCharting.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestDataFeeds {
            get => _mnuTestDataFeeds;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestDataFeeds_Click);
                if (_mnuTestDataFeeds != null)
                {
                    _mnuTestDataFeeds.Click -= handler;
                }

                _mnuTestDataFeeds = value;
                if (_mnuTestDataFeeds != null)
                {
                    _mnuTestDataFeeds.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestEditList {
            get => _mnuTestEditList;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestEditList_Click);
                if (_mnuTestEditList != null)
                {
                    _mnuTestEditList.Click -= handler;
                }

                _mnuTestEditList = value;
                if (_mnuTestEditList != null)
                {
                    _mnuTestEditList.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingSolved {
            get => _mnuTestErrorHandlingSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingSolved_Click);
                if (_mnuTestErrorHandlingSolved != null)
                {
                    _mnuTestErrorHandlingSolved.Click -= handler;
                }

                _mnuTestErrorHandlingSolved = value;
                if (_mnuTestErrorHandlingSolved != null)
                {
                    _mnuTestErrorHandlingSolved.Click += handler;
                }
            }
        }
    }
}
