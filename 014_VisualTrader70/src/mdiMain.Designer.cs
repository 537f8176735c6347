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

        public virtual MenuStrip mnuMain {
            get => _mnuMain;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuMain = value;
        }

        public virtual ToolStripMenuItem mnuFile {
            get => _mnuFile;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuFile = value;
        }

        public virtual ToolStripMenuItem mnuFileImportData {
            get => _mnuFileImportData;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuFileImportData_Click);
                if (_mnuFileImportData != null)
                {
                    _mnuFileImportData.Click -= handler;
                }

                _mnuFileImportData = value;
                if (_mnuFileImportData != null)
                {
                    _mnuFileImportData.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuPrintReports {
            get => _mnuPrintReports;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuPrintReports_Click);
                if (_mnuPrintReports != null)
                {
                    _mnuPrintReports.Click -= handler;
                }

                _mnuPrintReports = value;
                if (_mnuPrintReports != null)
                {
                    _mnuPrintReports.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuFileExit {
            get => _mnuFileExit;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuFileExit_Click);
                if (_mnuFileExit != null)
                {
                    _mnuFileExit.Click -= handler;
                }

                _mnuFileExit = value;
                if (_mnuFileExit != null)
                {
                    _mnuFileExit.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuEdit {
            get => _mnuEdit;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuEdit = value;
        }

        public virtual ToolStripMenuItem mnuEditDataSettings {
            get => _mnuEditDataSettings;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuEditDataSettings_Click);
                if (_mnuEditDataSettings != null)
                {
                    _mnuEditDataSettings.Click -= handler;
                }

                _mnuEditDataSettings = value;
                if (_mnuEditDataSettings != null)
                {
                    _mnuEditDataSettings.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuEditServerSettings {
            get => _mnuEditServerSettings;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuEditServerSettings_Click);
                if (_mnuEditServerSettings != null)
                {
                    _mnuEditServerSettings.Click -= handler;
                }

                _mnuEditServerSettings = value;
                if (_mnuEditServerSettings != null)
                {
                    _mnuEditServerSettings.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewCharts {
            get => _mnuViewCharts;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewCharts_Click);
                if (_mnuViewCharts != null)
                {
                    _mnuViewCharts.Click -= handler;
                }

                _mnuViewCharts = value;
                if (_mnuViewCharts != null)
                {
                    _mnuViewCharts.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewList {
            get => _mnuViewList;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewList_Click);
                if (_mnuViewList != null)
                {
                    _mnuViewList.Click -= handler;
                }

                _mnuViewList = value;
                if (_mnuViewList != null)
                {
                    _mnuViewList.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewList2 {
            get => _mnuViewList2;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewList2_Click);
                if (_mnuViewList2 != null)
                {
                    _mnuViewList2.Click -= handler;
                }

                _mnuViewList2 = value;
                if (_mnuViewList2 != null)
                {
                    _mnuViewList2.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewBrokerage {
            get => _mnuViewBrokerage;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewBrokerage_Click);
                if (_mnuViewBrokerage != null)
                {
                    _mnuViewBrokerage.Click -= handler;
                }

                _mnuViewBrokerage = value;
                if (_mnuViewBrokerage != null)
                {
                    _mnuViewBrokerage.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuViewPositions {
            get => _mnuViewPositions;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuViewPositions_Click);
                if (_mnuViewPositions != null)
                {
                    _mnuViewPositions.Click -= handler;
                }

                _mnuViewPositions = value;
                if (_mnuViewPositions != null)
                {
                    _mnuViewPositions.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTest {
            get => _mnuTest;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuTest = value;
        }

        public virtual ToolStripMenuItem mnuTestErrorHandling {
            get => _mnuTestErrorHandling;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuTestErrorHandling = value;
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingUnsolved {
            get => _mnuTestErrorHandlingUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingUnsolved_Click);
                if (_mnuTestErrorHandlingUnsolved != null)
                {
                    _mnuTestErrorHandlingUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingUnsolved = value;
                if (_mnuTestErrorHandlingUnsolved != null)
                {
                    _mnuTestErrorHandlingUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingExchangeMgrSolved {
            get => _mnuTestErrorHandlingExchangeMgrSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingExchangeMgrSolved_Click);
                if (_mnuTestErrorHandlingExchangeMgrSolved != null)
                {
                    _mnuTestErrorHandlingExchangeMgrSolved.Click -= handler;
                }

                _mnuTestErrorHandlingExchangeMgrSolved = value;
                if (_mnuTestErrorHandlingExchangeMgrSolved != null)
                {
                    _mnuTestErrorHandlingExchangeMgrSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingExchangeMgrUnSolved {
            get => _mnuTestErrorHandlingExchangeMgrUnSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingExchangeMgrUnSolved_Click);
                if (_mnuTestErrorHandlingExchangeMgrUnSolved != null)
                {
                    _mnuTestErrorHandlingExchangeMgrUnSolved.Click -= handler;
                }

                _mnuTestErrorHandlingExchangeMgrUnSolved = value;
                if (_mnuTestErrorHandlingExchangeMgrUnSolved != null)
                {
                    _mnuTestErrorHandlingExchangeMgrUnSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingGraphsSolved {
            get => _mnuTestErrorHandlingGraphsSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingGraphsSolved_Click);
                if (_mnuTestErrorHandlingGraphsSolved != null)
                {
                    _mnuTestErrorHandlingGraphsSolved.Click -= handler;
                }

                _mnuTestErrorHandlingGraphsSolved = value;
                if (_mnuTestErrorHandlingGraphsSolved != null)
                {
                    _mnuTestErrorHandlingGraphsSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingGraphsUnsolved {
            get => _mnuTestErrorHandlingGraphsUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingGraphsUnsolved_Click);
                if (_mnuTestErrorHandlingGraphsUnsolved != null)
                {
                    _mnuTestErrorHandlingGraphsUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingGraphsUnsolved = value;
                if (_mnuTestErrorHandlingGraphsUnsolved != null)
                {
                    _mnuTestErrorHandlingGraphsUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingIndicatorSolved {
            get => _mnuTestErrorHandlingIndicatorSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingIndicatorSolved_Click);
                if (_mnuTestErrorHandlingIndicatorSolved != null)
                {
                    _mnuTestErrorHandlingIndicatorSolved.Click -= handler;
                }

                _mnuTestErrorHandlingIndicatorSolved = value;
                if (_mnuTestErrorHandlingIndicatorSolved != null)
                {
                    _mnuTestErrorHandlingIndicatorSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingIndicatorUnsolved {
            get => _mnuTestErrorHandlingIndicatorUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingIndicatorUnsolved_Click);
                if (_mnuTestErrorHandlingIndicatorUnsolved != null)
                {
                    _mnuTestErrorHandlingIndicatorUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingIndicatorUnsolved = value;
                if (_mnuTestErrorHandlingIndicatorUnsolved != null)
                {
                    _mnuTestErrorHandlingIndicatorUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingMeasureSolved {
            get => _mnuTestErrorHandlingMeasureSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingMeasureSolved_Click);
                if (_mnuTestErrorHandlingMeasureSolved != null)
                {
                    _mnuTestErrorHandlingMeasureSolved.Click -= handler;
                }

                _mnuTestErrorHandlingMeasureSolved = value;
                if (_mnuTestErrorHandlingMeasureSolved != null)
                {
                    _mnuTestErrorHandlingMeasureSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingMeasureUnsolved {
            get => _mnuTestErrorHandlingMeasureUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingMeasureUnsolved_Click);
                if (_mnuTestErrorHandlingMeasureUnsolved != null)
                {
                    _mnuTestErrorHandlingMeasureUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingMeasureUnsolved = value;
                if (_mnuTestErrorHandlingMeasureUnsolved != null)
                {
                    _mnuTestErrorHandlingMeasureUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingLoadSaveSolved {
            get => _mnuTestErrorHandlingLoadSaveSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingLoadSaveSolved_Click);
                if (_mnuTestErrorHandlingLoadSaveSolved != null)
                {
                    _mnuTestErrorHandlingLoadSaveSolved.Click -= handler;
                }

                _mnuTestErrorHandlingLoadSaveSolved = value;
                if (_mnuTestErrorHandlingLoadSaveSolved != null)
                {
                    _mnuTestErrorHandlingLoadSaveSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingLoadSaveUnsolved {
            get => _mnuTestErrorHandlingLoadSaveUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingLoadSaveUnsolved_Click);
                if (_mnuTestErrorHandlingLoadSaveUnsolved != null)
                {
                    _mnuTestErrorHandlingLoadSaveUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingLoadSaveUnsolved = value;
                if (_mnuTestErrorHandlingLoadSaveUnsolved != null)
                {
                    _mnuTestErrorHandlingLoadSaveUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingControlsSolved {
            get => _mnuTestErrorHandlingControlsSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingControlsSolved_Click);
                if (_mnuTestErrorHandlingControlsSolved != null)
                {
                    _mnuTestErrorHandlingControlsSolved.Click -= handler;
                }

                _mnuTestErrorHandlingControlsSolved = value;
                if (_mnuTestErrorHandlingControlsSolved != null)
                {
                    _mnuTestErrorHandlingControlsSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingControlsUnsolved {
            get => _mnuTestErrorHandlingControlsUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingControlsUnsolved_Click);
                if (_mnuTestErrorHandlingControlsUnsolved != null)
                {
                    _mnuTestErrorHandlingControlsUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingControlsUnsolved = value;
                if (_mnuTestErrorHandlingControlsUnsolved != null)
                {
                    _mnuTestErrorHandlingControlsUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingReportingEngineSolved {
            get => _mnuTestErrorHandlingReportingEngineSolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingReportingEngineSolved_Click);
                if (_mnuTestErrorHandlingReportingEngineSolved != null)
                {
                    _mnuTestErrorHandlingReportingEngineSolved.Click -= handler;
                }

                _mnuTestErrorHandlingReportingEngineSolved = value;
                if (_mnuTestErrorHandlingReportingEngineSolved != null)
                {
                    _mnuTestErrorHandlingReportingEngineSolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestErrorHandlingReportingEngineUnsolved {
            get => _mnuTestErrorHandlingReportingEngineUnsolved;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestErrorHandlingReportingEngineUnsolved_Click);
                if (_mnuTestErrorHandlingReportingEngineUnsolved != null)
                {
                    _mnuTestErrorHandlingReportingEngineUnsolved.Click -= handler;
                }

                _mnuTestErrorHandlingReportingEngineUnsolved = value;
                if (_mnuTestErrorHandlingReportingEngineUnsolved != null)
                {
                    _mnuTestErrorHandlingReportingEngineUnsolved.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestExchangeInfo {
            get => _mnuTestExchangeInfo;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestExchangeInfo_Click);
                if (_mnuTestExchangeInfo != null)
                {
                    _mnuTestExchangeInfo.Click -= handler;
                }

                _mnuTestExchangeInfo = value;
                if (_mnuTestExchangeInfo != null)
                {
                    _mnuTestExchangeInfo.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestFileMenus {
            get => _mnuTestFileMenus;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestFileMenus_Click);
                if (_mnuTestFileMenus != null)
                {
                    _mnuTestFileMenus.Click -= handler;
                }

                _mnuTestFileMenus = value;
                if (_mnuTestFileMenus != null)
                {
                    _mnuTestFileMenus.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestFullTest {
            get => _mnuTestFullTest;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestFullTest_Click);
                if (_mnuTestFullTest != null)
                {
                    _mnuTestFullTest.Click -= handler;
                }

                _mnuTestFullTest = value;
                if (_mnuTestFullTest != null)
                {
                    _mnuTestFullTest.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestGraphicalObjects {
            get => _mnuTestGraphicalObjects;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestGraphicalObjects_Click);
                if (_mnuTestGraphicalObjects != null)
                {
                    _mnuTestGraphicalObjects.Click -= handler;
                }

                _mnuTestGraphicalObjects = value;
                if (_mnuTestGraphicalObjects != null)
                {
                    _mnuTestGraphicalObjects.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestIndicators {
            get => _mnuTestIndicators;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestIndicators_Click);
                if (_mnuTestIndicators != null)
                {
                    _mnuTestIndicators.Click -= handler;
                }

                _mnuTestIndicators = value;
                if (_mnuTestIndicators != null)
                {
                    _mnuTestIndicators.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestLinks {
            get => _mnuTestLinks;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestLinks_Click);
                if (_mnuTestLinks != null)
                {
                    _mnuTestLinks.Click -= handler;
                }

                _mnuTestLinks = value;
                if (_mnuTestLinks != null)
                {
                    _mnuTestLinks.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestMeasurements {
            get => _mnuTestMeasurements;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuTestMeasurements = value;
        }

        public virtual ToolStripMenuItem mnuTestMeasurementsAllShortRun {
            get => _mnuTestMeasurementsAllShortRun;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestMeasurementsAllShortRun_Click);
                if (_mnuTestMeasurementsAllShortRun != null)
                {
                    _mnuTestMeasurementsAllShortRun.Click -= handler;
                }

                _mnuTestMeasurementsAllShortRun = value;
                if (_mnuTestMeasurementsAllShortRun != null)
                {
                    _mnuTestMeasurementsAllShortRun.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestMeasurementsAllFullRun {
            get => _mnuTestMeasurementsAllFullRun;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestMeasurementsAllFullRun_Click);
                if (_mnuTestMeasurementsAllFullRun != null)
                {
                    _mnuTestMeasurementsAllFullRun.Click -= handler;
                }

                _mnuTestMeasurementsAllFullRun = value;
                if (_mnuTestMeasurementsAllFullRun != null)
                {
                    _mnuTestMeasurementsAllFullRun.Click += handler;
                }
            }
        }

        public virtual ToolStripSeparator mnuTestMeasurementsSeparator {
            get => _mnuTestMeasurementsSeparator;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuTestMeasurementsSeparator = value;
        }

        public virtual ToolStripMenuItem mnuTestPageUpDown {
            get => _mnuTestPageUpDown;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestPageUpDown_Click);
                if (_mnuTestPageUpDown != null)
                {
                    _mnuTestPageUpDown.Click -= handler;
                }

                _mnuTestPageUpDown = value;
                if (_mnuTestPageUpDown != null)
                {
                    _mnuTestPageUpDown.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestProfiles {
            get => _mnuTestProfiles;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestProfiles_Click);
                if (_mnuTestProfiles != null)
                {
                    _mnuTestProfiles.Click -= handler;
                }

                _mnuTestProfiles = value;
                if (_mnuTestProfiles != null)
                {
                    _mnuTestProfiles.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestSizing {
            get => _mnuTestSizing;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestSizing_Click);
                if (_mnuTestSizing != null)
                {
                    _mnuTestSizing.Click -= handler;
                }

                _mnuTestSizing = value;
                if (_mnuTestSizing != null)
                {
                    _mnuTestSizing.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestSmoke {
            get => _mnuTestSmoke;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestSmoke_Click);
                if (_mnuTestSmoke != null)
                {
                    _mnuTestSmoke.Click -= handler;
                }

                _mnuTestSmoke = value;
                if (_mnuTestSmoke != null)
                {
                    _mnuTestSmoke.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestTBOs {
            get => _mnuTestTBOs;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestTBOs_Click);
                if (_mnuTestTBOs != null)
                {
                    _mnuTestTBOs.Click -= handler;
                }

                _mnuTestTBOs = value;
                if (_mnuTestTBOs != null)
                {
                    _mnuTestTBOs.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestTransforms {
            get => _mnuTestTransforms;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestTransforms_Click);
                if (_mnuTestTransforms != null)
                {
                    _mnuTestTransforms.Click -= handler;
                }

                _mnuTestTransforms = value;
                if (_mnuTestTransforms != null)
                {
                    _mnuTestTransforms.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestUserInterface {
            get => _mnuTestUserInterface;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _mnuTestUserInterface = value;
        }

        public virtual ToolStripMenuItem mnuTestUserInterfaceRandom {
            get => _mnuTestUserInterfaceRandom;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestUserInterfaceRandom_Click);
                if (_mnuTestUserInterfaceRandom != null)
                {
                    _mnuTestUserInterfaceRandom.Click -= handler;
                }

                _mnuTestUserInterfaceRandom = value;
                if (_mnuTestUserInterfaceRandom != null)
                {
                    _mnuTestUserInterfaceRandom.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuTestUserInterfaceSpecificRandom {
            get => _mnuTestUserInterfaceSpecificRandom;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuTestUserInterfaceSpecificRandom_Click);
                if (_mnuTestUserInterfaceSpecificRandom != null)
                {
                    _mnuTestUserInterfaceSpecificRandom.Click -= handler;
                }

                _mnuTestUserInterfaceSpecificRandom = value;
                if (_mnuTestUserInterfaceSpecificRandom != null)
                {
                    _mnuTestUserInterfaceSpecificRandom.Click += handler;
                }
            }
        }

        public virtual ToolStripMenuItem mnuWhatsNew {
            get => _mnuWhatsNew;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(mnuWhatsNew_Click);
                if (_mnuWhatsNew != null)
                {
                    _mnuWhatsNew.Click -= handler;
                }

                _mnuWhatsNew = value;
                if (_mnuWhatsNew != null)
                {
                    _mnuWhatsNew.Click += handler;
                }
            }
        }

        public virtual TextBox txtSymbol {
            get => _txtSymbol;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                KeyPressEventHandler handler = new KeyPressEventHandler(txtSymbol_KeyPress);
                if (_txtSymbol != null)
                {
                    _txtSymbol.KeyPress -= handler;
                }

                _txtSymbol = value;
                if (_txtSymbol != null)
                {
                    _txtSymbol.KeyPress += handler;
                }
            }
        }

        public virtual System.Windows.Forms.Timer tmrEODUpdate {
            get => _tmrEODUpdate;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(tmrEODUpdate_Tick);
                if (_tmrEODUpdate != null)
                {
                    _tmrEODUpdate.Tick -= handler;
                }

                _tmrEODUpdate = value;
                if (_tmrEODUpdate != null)
                {
                    _tmrEODUpdate.Tick += handler;
                }
            }
        }

        public virtual System.Windows.Forms.Timer tmrTesting {
            get => _tmrTesting;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                EventHandler handler = new EventHandler(tmrTesting_Tick);
                if (_tmrTesting != null)
                {
                    _tmrTesting.Tick -= handler;
                }

                _tmrTesting = value;
                if (_tmrTesting != null)
                {
                    _tmrTesting.Tick += handler;
                }
            }
        }

        public virtual System.Windows.Forms.Timer tmrProcessCmds {
            get => _tmrProcessCmds;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _tmrProcessCmds = value;
        }

        public virtual System.Windows.Forms.Timer tmrRender {
            get => _tmrRender;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _tmrRender = value;
        }

        public virtual System.Windows.Forms.Timer tmrAnimation {
            get => _tmrAnimation;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _tmrAnimation = value;
        }

        public virtual System.Windows.Forms.Timer tmrProcessSymbol {
            get => _tmrProcessSymbol;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _tmrProcessSymbol = value;
        }

        public virtual System.Windows.Forms.Timer tmrExit {
            get => _tmrExit;
            [MethodImpl(MethodImplOptions.Synchronized)]
            set => _tmrExit = value;
        }

        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("mnuMain")]
        private MenuStrip _mnuMain;
        [AccessedThroughProperty("mnuFile")]
        private ToolStripMenuItem _mnuFile;
        [AccessedThroughProperty("mnuFileImportData")]
        private ToolStripMenuItem _mnuFileImportData;
        [AccessedThroughProperty("mnuPrintReports")]
        private ToolStripMenuItem _mnuPrintReports;
        [AccessedThroughProperty("mnuFileExit")]
        private ToolStripMenuItem _mnuFileExit;
        [AccessedThroughProperty("mnuEdit")]
        private ToolStripMenuItem _mnuEdit;
        [AccessedThroughProperty("mnuEditDataSettings")]
        private ToolStripMenuItem _mnuEditDataSettings;
        [AccessedThroughProperty("mnuEditServerSettings")]
        private ToolStripMenuItem _mnuEditServerSettings;
        [AccessedThroughProperty("mnuView")]
        private ToolStripMenuItem _mnuView;
        [AccessedThroughProperty("mnuViewCharts")]
        private ToolStripMenuItem _mnuViewCharts;
        [AccessedThroughProperty("mnuViewList")]
        private ToolStripMenuItem _mnuViewList;
        [AccessedThroughProperty("mnuViewList2")]
        private ToolStripMenuItem _mnuViewList2;
        [AccessedThroughProperty("mnuViewBrokerage")]
        private ToolStripMenuItem _mnuViewBrokerage;
        [AccessedThroughProperty("mnuViewPositions")]
        private ToolStripMenuItem _mnuViewPositions;
        [AccessedThroughProperty("mnuViewSeparator")]
        private ToolStripSeparator _mnuViewSeparator;
        [AccessedThroughProperty("mnuViewPlaybackFeature")]
        private ToolStripMenuItem _mnuViewPlaybackFeature;
        [AccessedThroughProperty("mnuViewPatternsFeature")]
        private ToolStripMenuItem _mnuViewPatternsFeature;
        [AccessedThroughProperty("mnuTools")]
        private ToolStripMenuItem _mnuTools;
        [AccessedThroughProperty("mnuToolsInitializeDatafeed")]
        private ToolStripMenuItem _mnuToolsInitializeDatafeed;
        [AccessedThroughProperty("mnuToolsDisconnect")]
        private ToolStripMenuItem _mnuToolsDisconnect;
        [AccessedThroughProperty("mnuToolsSeparator1")]
        private ToolStripSeparator _mnuToolsSeparator1;
        [AccessedThroughProperty("mnuToolsEnableGeometryServer")]
        private ToolStripMenuItem _mnuToolsEnableGeometryServer;
        [AccessedThroughProperty("mnuToolsDisableGeometryServer")]
        private ToolStripMenuItem _mnuToolsDisableGeometryServer;
        [AccessedThroughProperty("mnuToolsSeparator2")]
        private ToolStripSeparator _mnuToolsSeparator2;
        [AccessedThroughProperty("mnuEditBackupGroupsLocation")]
        private ToolStripMenuItem _mnuEditBackupGroupsLocation;
        [AccessedThroughProperty("mnuEditRestoreGroupsLocation")]
        private ToolStripMenuItem _mnuEditRestoreGroupsLocation;
        [AccessedThroughProperty("mnuToolsSeparator21")]
        private ToolStripSeparator _mnuToolsSeparator21;
        [AccessedThroughProperty("mnuEditResetGroupsLocation")]
        private ToolStripMenuItem _mnuEditResetGroupsLocation;
        [AccessedThroughProperty("mnuViewReset")]
        private ToolStripMenuItem _mnuViewReset;
        [AccessedThroughProperty("mnuToolsSeparator3")]
        private ToolStripSeparator _mnuToolsSeparator3;
        [AccessedThroughProperty("mnuViewCheckSpeed")]
        private ToolStripMenuItem _mnuViewCheckSpeed;
        [AccessedThroughProperty("mnuToolsImportPriorSettings")]
        private ToolStripMenuItem _mnuToolsImportPriorSettings;
        [AccessedThroughProperty("mnuToolsOptions")]
        private ToolStripMenuItem _mnuToolsOptions;
        [AccessedThroughProperty("mnuTest")]
        private ToolStripMenuItem _mnuTest;
        [AccessedThroughProperty("mnuTestAllShortRun")]
        private ToolStripMenuItem _mnuTestAllShortRun;
        [AccessedThroughProperty("mnuTestAllFullRun")]
        private ToolStripMenuItem _mnuTestAllFullRun;
        [AccessedThroughProperty("mnuTestLocaleSetToInternational")]
        private ToolStripMenuItem _mnuTestLocaleSetToInternational;
        [AccessedThroughProperty("mnuTestLocaleResetToEnglish")]
        private ToolStripMenuItem _mnuTestLocaleResetToEnglish;
        [AccessedThroughProperty("mnuTestSeparator")]
        private ToolStripSeparator _mnuTestSeparator;
        [AccessedThroughProperty("mnuTestAlerts")]
        private ToolStripMenuItem _mnuTestAlerts;
        [AccessedThroughProperty("mnuTestChartBook")]
        private ToolStripMenuItem _mnuTestChartBook;
        [AccessedThroughProperty("mnuTestCharting")]
        private ToolStripMenuItem _mnuTestCharting;
        [AccessedThroughProperty("mnuTestDataFeeds")]
        private ToolStripMenuItem _mnuTestDataFeeds;
        [AccessedThroughProperty("mnuTestEditList")]
        private ToolStripMenuItem _mnuTestEditList;
        [AccessedThroughProperty("mnuTestErrorHandling")]
        private ToolStripMenuItem _mnuTestErrorHandling;
        [AccessedThroughProperty("mnuTestErrorHandlingSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingUnsolved;
        [AccessedThroughProperty("mnuTestErrorHandlingExchangeMgrSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingExchangeMgrSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingExchangeMgrUnSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingExchangeMgrUnSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingGraphsSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingGraphsSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingGraphsUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingGraphsUnsolved;
        [AccessedThroughProperty("mnuTestErrorHandlingIndicatorSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingIndicatorSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingIndicatorUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingIndicatorUnsolved;
        [AccessedThroughProperty("mnuTestErrorHandlingMeasureSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingMeasureSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingMeasureUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingMeasureUnsolved;
        [AccessedThroughProperty("mnuTestErrorHandlingLoadSaveSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingLoadSaveSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingLoadSaveUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingLoadSaveUnsolved;
        [AccessedThroughProperty("mnuTestErrorHandlingControlsSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingControlsSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingControlsUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingControlsUnsolved;
        [AccessedThroughProperty("mnuTestErrorHandlingReportingEngineSolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingReportingEngineSolved;
        [AccessedThroughProperty("mnuTestErrorHandlingReportingEngineUnsolved")]
        private ToolStripMenuItem _mnuTestErrorHandlingReportingEngineUnsolved;
        [AccessedThroughProperty("mnuTestExchangeInfo")]
        private ToolStripMenuItem _mnuTestExchangeInfo;
        [AccessedThroughProperty("mnuTestFileMenus")]
        private ToolStripMenuItem _mnuTestFileMenus;
        [AccessedThroughProperty("mnuTestFullTest")]
        private ToolStripMenuItem _mnuTestFullTest;
        [AccessedThroughProperty("mnuTestGraphicalObjects")]
        private ToolStripMenuItem _mnuTestGraphicalObjects;
        [AccessedThroughProperty("mnuTestIndicators")]
        private ToolStripMenuItem _mnuTestIndicators;
        [AccessedThroughProperty("mnuTestLinks")]
        private ToolStripMenuItem _mnuTestLinks;
        [AccessedThroughProperty("mnuTestMeasurements")]
        private ToolStripMenuItem _mnuTestMeasurements;
        [AccessedThroughProperty("mnuTestMeasurementsAllShortRun")]
        private ToolStripMenuItem _mnuTestMeasurementsAllShortRun;
        [AccessedThroughProperty("mnuTestMeasurementsAllFullRun")]
        private ToolStripMenuItem _mnuTestMeasurementsAllFullRun;
        [AccessedThroughProperty("mnuTestMeasurementsSeparator")]
        private ToolStripSeparator _mnuTestMeasurementsSeparator;
        [AccessedThroughProperty("mnuTestPageUpDown")]
        private ToolStripMenuItem _mnuTestPageUpDown;
        [AccessedThroughProperty("mnuTestProfiles")]
        private ToolStripMenuItem _mnuTestProfiles;
        [AccessedThroughProperty("mnuTestSizing")]
        private ToolStripMenuItem _mnuTestSizing;
        [AccessedThroughProperty("mnuTestSmoke")]
        private ToolStripMenuItem _mnuTestSmoke;
        [AccessedThroughProperty("mnuTestTBOs")]
        private ToolStripMenuItem _mnuTestTBOs;
        [AccessedThroughProperty("mnuTestTransforms")]
        private ToolStripMenuItem _mnuTestTransforms;
        [AccessedThroughProperty("mnuTestUserInterface")]
        private ToolStripMenuItem _mnuTestUserInterface;
        [AccessedThroughProperty("mnuTestUserInterfaceRandom")]
        private ToolStripMenuItem _mnuTestUserInterfaceRandom;
        [AccessedThroughProperty("mnuTestUserInterfaceSpecificRandom")]
        private ToolStripMenuItem _mnuTestUserInterfaceSpecificRandom;
        [AccessedThroughProperty("mnuHelp")]
        private ToolStripMenuItem _mnuHelp;
        [AccessedThroughProperty("mnuHelpTutorials")]
        private ToolStripMenuItem _mnuHelpTutorials;
        [AccessedThroughProperty("mnuHelpContents")]
        private ToolStripMenuItem _mnuHelpContents;
        [AccessedThroughProperty("mnuHelpIndicatorsSystems")]
        private ToolStripMenuItem _mnuHelpIndicatorsSystems;
        [AccessedThroughProperty("mnuHelpManuals")]
        private ToolStripMenuItem _mnuHelpManuals;
        [AccessedThroughProperty("mnuHelpManual0")]
        private ToolStripMenuItem _mnuHelpManual0;
        [AccessedThroughProperty("mnuWhatsNew")]
        private ToolStripMenuItem _mnuWhatsNew;
        [AccessedThroughProperty("mnuHelpDalrizaOnTheWeb")]
        private ToolStripMenuItem _mnuHelpDalrizaOnTheWeb;
        [AccessedThroughProperty("mnuHelpVisualTraderHome")]
        private ToolStripMenuItem _mnuHelpVisualTraderHome;
        [AccessedThroughProperty("mnuHelpTechnicalSupport")]
        private ToolStripMenuItem _mnuHelpTechnicalSupport;
        [AccessedThroughProperty("mnuHelpForum")]
        private ToolStripMenuItem _mnuHelpForum;
        [AccessedThroughProperty("mnuHelpDalrizaClub")]
        private ToolStripMenuItem _mnuHelpDalrizaClub;
        [AccessedThroughProperty("mnuHelpSeparator2")]
        private ToolStripSeparator _mnuHelpSeparator2;
        [AccessedThroughProperty("mnuHelpRegistration")]
        private ToolStripMenuItem _mnuHelpRegistration;
        [AccessedThroughProperty("mnuHelpSeparator1")]
        private ToolStripSeparator _mnuHelpSeparator1;
        [AccessedThroughProperty("mnuHelpAbout")]
        private ToolStripMenuItem _mnuHelpAbout;
        [AccessedThroughProperty("txtSymbol")]
        private TextBox _txtSymbol;
        [AccessedThroughProperty("tmrEODUpdate")]
        private System.Windows.Forms.Timer _tmrEODUpdate;
        [AccessedThroughProperty("tmrTesting")]
        private System.Windows.Forms.Timer _tmrTesting;
        [AccessedThroughProperty("tmrProcessCmds")]
        private System.Windows.Forms.Timer _tmrProcessCmds;
        [AccessedThroughProperty("tmrRender")]
        private System.Windows.Forms.Timer _tmrRender;
        [AccessedThroughProperty("tmrAnimation")]
        private System.Windows.Forms.Timer _tmrAnimation;
        [AccessedThroughProperty("tmrProcessSymbol")]
        private System.Windows.Forms.Timer _tmrProcessSymbol;
        [AccessedThroughProperty("tmrExit")]
        private System.Windows.Forms.Timer _tmrExit;

        /// <summary>
        /// The nested class interface that ComClass gives a Visual Basic class; this window adds no
        /// members of its own to it.
        /// </summary>
        [Guid("5B9C5367-259D-4BEF-BC11-414C4F492357")]
        [ComVisible(true)]
        public interface _mdiMain
        {
        }

        public mdiMain()
        {
            InitializeComponent();
            msCaption = Text;
        }

        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            mnuMain = new MenuStrip();
            mnuFile = new ToolStripMenuItem();
            mnuFileImportData = new ToolStripMenuItem();
            mnuPrintReports = new ToolStripMenuItem();
            mnuFileExit = new ToolStripMenuItem();
            mnuEdit = new ToolStripMenuItem();
            mnuEditDataSettings = new ToolStripMenuItem();
            mnuEditServerSettings = new ToolStripMenuItem();
            mnuView = new ToolStripMenuItem();
            mnuViewCharts = new ToolStripMenuItem();
            mnuViewList = new ToolStripMenuItem();
            mnuViewList2 = new ToolStripMenuItem();
            mnuViewBrokerage = new ToolStripMenuItem();
            mnuViewPositions = new ToolStripMenuItem();
            mnuViewSeparator = new ToolStripSeparator();
            mnuViewPlaybackFeature = new ToolStripMenuItem();
            mnuViewPatternsFeature = new ToolStripMenuItem();
            mnuTools = new ToolStripMenuItem();
            mnuToolsInitializeDatafeed = new ToolStripMenuItem();
            mnuToolsDisconnect = new ToolStripMenuItem();
            mnuToolsSeparator1 = new ToolStripSeparator();
            mnuToolsEnableGeometryServer = new ToolStripMenuItem();
            mnuToolsDisableGeometryServer = new ToolStripMenuItem();
            mnuToolsSeparator2 = new ToolStripSeparator();
            mnuEditBackupGroupsLocation = new ToolStripMenuItem();
            mnuEditRestoreGroupsLocation = new ToolStripMenuItem();
            mnuToolsSeparator21 = new ToolStripSeparator();
            mnuEditResetGroupsLocation = new ToolStripMenuItem();
            mnuViewReset = new ToolStripMenuItem();
            mnuToolsSeparator3 = new ToolStripSeparator();
            mnuViewCheckSpeed = new ToolStripMenuItem();
            mnuToolsImportPriorSettings = new ToolStripMenuItem();
            mnuToolsOptions = new ToolStripMenuItem();
            mnuTest = new ToolStripMenuItem();
            mnuTestAllShortRun = new ToolStripMenuItem();
            mnuTestAllFullRun = new ToolStripMenuItem();
            mnuTestLocaleSetToInternational = new ToolStripMenuItem();
            mnuTestLocaleResetToEnglish = new ToolStripMenuItem();
            mnuTestSeparator = new ToolStripSeparator();
            mnuTestAlerts = new ToolStripMenuItem();
            mnuTestChartBook = new ToolStripMenuItem();
            mnuTestCharting = new ToolStripMenuItem();
            mnuTestDataFeeds = new ToolStripMenuItem();
            mnuTestEditList = new ToolStripMenuItem();
            mnuTestErrorHandling = new ToolStripMenuItem();
            mnuTestErrorHandlingSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingUnsolved = new ToolStripMenuItem();
            mnuTestErrorHandlingExchangeMgrSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingExchangeMgrUnSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingGraphsSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingGraphsUnsolved = new ToolStripMenuItem();
            mnuTestErrorHandlingIndicatorSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingIndicatorUnsolved = new ToolStripMenuItem();
            mnuTestErrorHandlingMeasureSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingMeasureUnsolved = new ToolStripMenuItem();
            mnuTestErrorHandlingLoadSaveSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingLoadSaveUnsolved = new ToolStripMenuItem();
            mnuTestErrorHandlingControlsSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingControlsUnsolved = new ToolStripMenuItem();
            mnuTestErrorHandlingReportingEngineSolved = new ToolStripMenuItem();
            mnuTestErrorHandlingReportingEngineUnsolved = new ToolStripMenuItem();
            mnuTestExchangeInfo = new ToolStripMenuItem();
            mnuTestFileMenus = new ToolStripMenuItem();
            mnuTestFullTest = new ToolStripMenuItem();
            mnuTestGraphicalObjects = new ToolStripMenuItem();
            mnuTestIndicators = new ToolStripMenuItem();
            mnuTestLinks = new ToolStripMenuItem();
            mnuTestMeasurements = new ToolStripMenuItem();
            mnuTestMeasurementsAllShortRun = new ToolStripMenuItem();
            mnuTestMeasurementsAllFullRun = new ToolStripMenuItem();
            mnuTestMeasurementsSeparator = new ToolStripSeparator();
            mnuTestPageUpDown = new ToolStripMenuItem();
            mnuTestProfiles = new ToolStripMenuItem();
            mnuTestSizing = new ToolStripMenuItem();
            mnuTestSmoke = new ToolStripMenuItem();
            mnuTestTBOs = new ToolStripMenuItem();
            mnuTestTransforms = new ToolStripMenuItem();
            mnuTestUserInterface = new ToolStripMenuItem();
            mnuTestUserInterfaceRandom = new ToolStripMenuItem();
            mnuTestUserInterfaceSpecificRandom = new ToolStripMenuItem();
            mnuHelp = new ToolStripMenuItem();
            mnuHelpTutorials = new ToolStripMenuItem();
            mnuHelpContents = new ToolStripMenuItem();
            mnuHelpIndicatorsSystems = new ToolStripMenuItem();
            mnuHelpManuals = new ToolStripMenuItem();
            mnuHelpManual0 = new ToolStripMenuItem();
            mnuWhatsNew = new ToolStripMenuItem();
            mnuHelpDalrizaOnTheWeb = new ToolStripMenuItem();
            mnuHelpVisualTraderHome = new ToolStripMenuItem();
            mnuHelpTechnicalSupport = new ToolStripMenuItem();
            mnuHelpForum = new ToolStripMenuItem();
            mnuHelpDalrizaClub = new ToolStripMenuItem();
            mnuHelpSeparator2 = new ToolStripSeparator();
            mnuHelpRegistration = new ToolStripMenuItem();
            mnuHelpSeparator1 = new ToolStripSeparator();
            mnuHelpAbout = new ToolStripMenuItem();
            txtSymbol = new TextBox();
            tmrEODUpdate = new System.Windows.Forms.Timer(components);
            tmrTesting = new System.Windows.Forms.Timer(components);
            tmrProcessCmds = new System.Windows.Forms.Timer(components);
            tmrRender = new System.Windows.Forms.Timer(components);
            tmrAnimation = new System.Windows.Forms.Timer(components);
            tmrProcessSymbol = new System.Windows.Forms.Timer(components);
            tmrExit = new System.Windows.Forms.Timer(components);
            mnuMain.SuspendLayout();
            SuspendLayout();
            //
            // mnuMain
            //
            mnuMain.Items.AddRange(new ToolStripItem[] {mnuFile, mnuEdit, mnuView, mnuTools, mnuTest, mnuHelp});
            mnuMain.Location = new System.Drawing.Point(0, 0);
            mnuMain.Name = "mnuMain";
            mnuMain.Size = new System.Drawing.Size(1016, 24);
            mnuMain.TabIndex = 1;
            //
            // mnuFile
            //
            mnuFile.DropDownItems.AddRange(new ToolStripItem[] {mnuFileImportData, mnuPrintReports, mnuFileExit});
            mnuFile.Name = "mnuFile";
            mnuFile.Text = "&File";
            //
            // mnuFileImportData
            //
            mnuFileImportData.Name = "mnuFileImportData";
            mnuFileImportData.Text = "&Import Data...";
            //
            // mnuPrintReports
            //
            mnuPrintReports.Name = "mnuPrintReports";
            mnuPrintReports.Text = "&Print Reports...";
            //
            // mnuFileExit
            //
            mnuFileExit.Name = "mnuFileExit";
            mnuFileExit.Text = "E&xit";
            //
            // mnuEdit
            //
            mnuEdit.DropDownItems.AddRange(new ToolStripItem[] {mnuEditDataSettings, mnuEditServerSettings});
            mnuEdit.Name = "mnuEdit";
            mnuEdit.Text = "&Edit";
            //
            // mnuEditDataSettings
            //
            mnuEditDataSettings.Name = "mnuEditDataSettings";
            mnuEditDataSettings.Text = "&Data Settings...";
            //
            // mnuEditServerSettings
            //
            mnuEditServerSettings.Name = "mnuEditServerSettings";
            mnuEditServerSettings.Text = "&Server Settings...";
            //
            // mnuView
            //
            mnuView.DropDownItems.AddRange(new ToolStripItem[] {mnuViewCharts, mnuViewList, mnuViewList2, mnuViewBrokerage, mnuViewPositions, mnuViewSeparator, mnuViewPlaybackFeature, mnuViewPatternsFeature});
            mnuView.Name = "mnuView";
            mnuView.Text = "&View";
            //
            // mnuViewCharts
            //
            mnuViewCharts.Name = "mnuViewCharts";
            mnuViewCharts.Text = "&Charts";
            //
            // mnuViewList
            //
            mnuViewList.Name = "mnuViewList";
            mnuViewList.Text = "&List";
            //
            // mnuViewList2
            //
            mnuViewList2.Name = "mnuViewList2";
            mnuViewList2.Text = "List &2";
            //
            // mnuViewBrokerage
            //
            mnuViewBrokerage.Name = "mnuViewBrokerage";
            mnuViewBrokerage.Text = "&Brokerage";
            //
            // mnuViewPositions
            //
            mnuViewPositions.Name = "mnuViewPositions";
            mnuViewPositions.Text = "P&ositions";
            //
            // mnuViewSeparator
            //
            mnuViewSeparator.Name = "mnuViewSeparator";
            //
            // mnuViewPlaybackFeature
            //
            mnuViewPlaybackFeature.Name = "mnuViewPlaybackFeature";
            mnuViewPlaybackFeature.Text = "Play&back Feature";
            //
            // mnuViewPatternsFeature
            //
            mnuViewPatternsFeature.Name = "mnuViewPatternsFeature";
            mnuViewPatternsFeature.Text = "P&atterns Feature";
            //
            // mnuTools
            //
            mnuTools.DropDownItems.AddRange(new ToolStripItem[] {mnuToolsInitializeDatafeed, mnuToolsDisconnect, mnuToolsSeparator1, mnuToolsEnableGeometryServer, mnuToolsDisableGeometryServer, mnuToolsSeparator2, mnuEditBackupGroupsLocation, mnuEditRestoreGroupsLocation, mnuToolsSeparator21, mnuEditResetGroupsLocation, mnuViewReset, mnuToolsSeparator3, mnuViewCheckSpeed, mnuToolsImportPriorSettings, mnuToolsOptions});
            mnuTools.Name = "mnuTools";
            mnuTools.Text = "&Tools";
            //
            // mnuToolsInitializeDatafeed
            //
            mnuToolsInitializeDatafeed.Name = "mnuToolsInitializeDatafeed";
            mnuToolsInitializeDatafeed.Text = "&Initialize Datafeed";
            //
            // mnuToolsDisconnect
            //
            mnuToolsDisconnect.Name = "mnuToolsDisconnect";
            mnuToolsDisconnect.Text = "&Disconnect";
            //
            // mnuToolsSeparator1
            //
            mnuToolsSeparator1.Name = "mnuToolsSeparator1";
            //
            // mnuToolsEnableGeometryServer
            //
            mnuToolsEnableGeometryServer.Name = "mnuToolsEnableGeometryServer";
            mnuToolsEnableGeometryServer.Text = "&Enable Geometry Server";
            //
            // mnuToolsDisableGeometryServer
            //
            mnuToolsDisableGeometryServer.Name = "mnuToolsDisableGeometryServer";
            mnuToolsDisableGeometryServer.Text = "Disa&ble Geometry Server";
            //
            // mnuToolsSeparator2
            //
            mnuToolsSeparator2.Name = "mnuToolsSeparator2";
            //
            // mnuEditBackupGroupsLocation
            //
            mnuEditBackupGroupsLocation.Name = "mnuEditBackupGroupsLocation";
            mnuEditBackupGroupsLocation.Text = "Bac&kup Groups Location";
            //
            // mnuEditRestoreGroupsLocation
            //
            mnuEditRestoreGroupsLocation.Name = "mnuEditRestoreGroupsLocation";
            mnuEditRestoreGroupsLocation.Text = "&Restore Groups Location";
            //
            // mnuToolsSeparator21
            //
            mnuToolsSeparator21.Name = "mnuToolsSeparator21";
            //
            // mnuEditResetGroupsLocation
            //
            mnuEditResetGroupsLocation.Name = "mnuEditResetGroupsLocation";
            mnuEditResetGroupsLocation.Text = "Reset &Groups Location";
            //
            // mnuViewReset
            //
            mnuViewReset.Name = "mnuViewReset";
            mnuViewReset.Text = "Reset &View";
            //
            // mnuToolsSeparator3
            //
            mnuToolsSeparator3.Name = "mnuToolsSeparator3";
            //
            // mnuViewCheckSpeed
            //
            mnuViewCheckSpeed.Name = "mnuViewCheckSpeed";
            mnuViewCheckSpeed.Text = "Check &Speed";
            //
            // mnuToolsImportPriorSettings
            //
            mnuToolsImportPriorSettings.Name = "mnuToolsImportPriorSettings";
            mnuToolsImportPriorSettings.Text = "Import &Prior Settings...";
            //
            // mnuToolsOptions
            //
            mnuToolsOptions.Name = "mnuToolsOptions";
            mnuToolsOptions.Text = "&Options...";
            //
            // mnuTest
            //
            mnuTest.DropDownItems.AddRange(new ToolStripItem[] {mnuTestAllShortRun, mnuTestAllFullRun, mnuTestLocaleSetToInternational, mnuTestLocaleResetToEnglish, mnuTestSeparator, mnuTestAlerts, mnuTestChartBook, mnuTestCharting, mnuTestDataFeeds, mnuTestEditList, mnuTestErrorHandling, mnuTestExchangeInfo, mnuTestFileMenus, mnuTestFullTest, mnuTestGraphicalObjects, mnuTestIndicators, mnuTestLinks, mnuTestMeasurements, mnuTestPageUpDown, mnuTestProfiles, mnuTestSizing, mnuTestSmoke, mnuTestTBOs, mnuTestTransforms, mnuTestUserInterface});
            mnuTest.Name = "mnuTest";
            mnuTest.Text = "&Test";
            //
            // mnuTestAllShortRun
            //
            mnuTestAllShortRun.Name = "mnuTestAllShortRun";
            mnuTestAllShortRun.Text = "All Short Run";
            //
            // mnuTestAllFullRun
            //
            mnuTestAllFullRun.Name = "mnuTestAllFullRun";
            mnuTestAllFullRun.Text = "All Full Run";
            //
            // mnuTestLocaleSetToInternational
            //
            mnuTestLocaleSetToInternational.Name = "mnuTestLocaleSetToInternational";
            mnuTestLocaleSetToInternational.Text = "Locale Set To International";
            //
            // mnuTestLocaleResetToEnglish
            //
            mnuTestLocaleResetToEnglish.Name = "mnuTestLocaleResetToEnglish";
            mnuTestLocaleResetToEnglish.Text = "Locale Reset To English";
            //
            // mnuTestSeparator
            //
            mnuTestSeparator.Name = "mnuTestSeparator";
            //
            // mnuTestAlerts
            //
            mnuTestAlerts.Name = "mnuTestAlerts";
            mnuTestAlerts.Text = "Alerts";
            //
            // mnuTestChartBook
            //
            mnuTestChartBook.Name = "mnuTestChartBook";
            mnuTestChartBook.Text = "Chart Book";
            //
            // mnuTestCharting
            //
            mnuTestCharting.Name = "mnuTestCharting";
            mnuTestCharting.Text = "Charting";
            //
            // mnuTestDataFeeds
            //
            mnuTestDataFeeds.Name = "mnuTestDataFeeds";
            mnuTestDataFeeds.Text = "Data Feeds";
            //
            // mnuTestEditList
            //
            mnuTestEditList.Name = "mnuTestEditList";
            mnuTestEditList.Text = "Edit List";
            //
            // mnuTestErrorHandling
            //
            mnuTestErrorHandling.DropDownItems.AddRange(new ToolStripItem[] {mnuTestErrorHandlingSolved, mnuTestErrorHandlingUnsolved, mnuTestErrorHandlingExchangeMgrSolved, mnuTestErrorHandlingExchangeMgrUnSolved, mnuTestErrorHandlingGraphsSolved, mnuTestErrorHandlingGraphsUnsolved, mnuTestErrorHandlingIndicatorSolved, mnuTestErrorHandlingIndicatorUnsolved, mnuTestErrorHandlingMeasureSolved, mnuTestErrorHandlingMeasureUnsolved, mnuTestErrorHandlingLoadSaveSolved, mnuTestErrorHandlingLoadSaveUnsolved, mnuTestErrorHandlingControlsSolved, mnuTestErrorHandlingControlsUnsolved, mnuTestErrorHandlingReportingEngineSolved, mnuTestErrorHandlingReportingEngineUnsolved});
            mnuTestErrorHandling.Name = "mnuTestErrorHandling";
            mnuTestErrorHandling.Text = "Error Handling";
            //
            // mnuTestErrorHandlingSolved
            //
            mnuTestErrorHandlingSolved.Name = "mnuTestErrorHandlingSolved";
            mnuTestErrorHandlingSolved.Text = "Solved";
            //
            // mnuTestErrorHandlingUnsolved
            //
            mnuTestErrorHandlingUnsolved.Name = "mnuTestErrorHandlingUnsolved";
            mnuTestErrorHandlingUnsolved.Text = "Unsolved";
            //
            // mnuTestErrorHandlingExchangeMgrSolved
            //
            mnuTestErrorHandlingExchangeMgrSolved.Name = "mnuTestErrorHandlingExchangeMgrSolved";
            mnuTestErrorHandlingExchangeMgrSolved.Text = "Exchange Mgr Solved";
            //
            // mnuTestErrorHandlingExchangeMgrUnSolved
            //
            mnuTestErrorHandlingExchangeMgrUnSolved.Name = "mnuTestErrorHandlingExchangeMgrUnSolved";
            mnuTestErrorHandlingExchangeMgrUnSolved.Text = "Exchange Mgr Unsolved";
            //
            // mnuTestErrorHandlingGraphsSolved
            //
            mnuTestErrorHandlingGraphsSolved.Name = "mnuTestErrorHandlingGraphsSolved";
            mnuTestErrorHandlingGraphsSolved.Text = "Graphs Solved";
            //
            // mnuTestErrorHandlingGraphsUnsolved
            //
            mnuTestErrorHandlingGraphsUnsolved.Name = "mnuTestErrorHandlingGraphsUnsolved";
            mnuTestErrorHandlingGraphsUnsolved.Text = "Graphs Unsolved";
            //
            // mnuTestErrorHandlingIndicatorSolved
            //
            mnuTestErrorHandlingIndicatorSolved.Name = "mnuTestErrorHandlingIndicatorSolved";
            mnuTestErrorHandlingIndicatorSolved.Text = "Indicator Solved";
            //
            // mnuTestErrorHandlingIndicatorUnsolved
            //
            mnuTestErrorHandlingIndicatorUnsolved.Name = "mnuTestErrorHandlingIndicatorUnsolved";
            mnuTestErrorHandlingIndicatorUnsolved.Text = "Indicator Unsolved";
            //
            // mnuTestErrorHandlingMeasureSolved
            //
            mnuTestErrorHandlingMeasureSolved.Name = "mnuTestErrorHandlingMeasureSolved";
            mnuTestErrorHandlingMeasureSolved.Text = "Measure Solved";
            //
            // mnuTestErrorHandlingMeasureUnsolved
            //
            mnuTestErrorHandlingMeasureUnsolved.Name = "mnuTestErrorHandlingMeasureUnsolved";
            mnuTestErrorHandlingMeasureUnsolved.Text = "Measure Unsolved";
            //
            // mnuTestErrorHandlingLoadSaveSolved
            //
            mnuTestErrorHandlingLoadSaveSolved.Name = "mnuTestErrorHandlingLoadSaveSolved";
            mnuTestErrorHandlingLoadSaveSolved.Text = "Load Save Solved";
            //
            // mnuTestErrorHandlingLoadSaveUnsolved
            //
            mnuTestErrorHandlingLoadSaveUnsolved.Name = "mnuTestErrorHandlingLoadSaveUnsolved";
            mnuTestErrorHandlingLoadSaveUnsolved.Text = "Load Save Unsolved";
            //
            // mnuTestErrorHandlingControlsSolved
            //
            mnuTestErrorHandlingControlsSolved.Name = "mnuTestErrorHandlingControlsSolved";
            mnuTestErrorHandlingControlsSolved.Text = "Controls Solved";
            //
            // mnuTestErrorHandlingControlsUnsolved
            //
            mnuTestErrorHandlingControlsUnsolved.Name = "mnuTestErrorHandlingControlsUnsolved";
            mnuTestErrorHandlingControlsUnsolved.Text = "Controls Unsolved";
            //
            // mnuTestErrorHandlingReportingEngineSolved
            //
            mnuTestErrorHandlingReportingEngineSolved.Name = "mnuTestErrorHandlingReportingEngineSolved";
            mnuTestErrorHandlingReportingEngineSolved.Text = "Reporting Engine Solved";
            //
            // mnuTestErrorHandlingReportingEngineUnsolved
            //
            mnuTestErrorHandlingReportingEngineUnsolved.Name = "mnuTestErrorHandlingReportingEngineUnsolved";
            mnuTestErrorHandlingReportingEngineUnsolved.Text = "Reporting Engine Unsolved";
            //
            // mnuTestExchangeInfo
            //
            mnuTestExchangeInfo.Name = "mnuTestExchangeInfo";
            mnuTestExchangeInfo.Text = "Exchange Info";
            //
            // mnuTestFileMenus
            //
            mnuTestFileMenus.Name = "mnuTestFileMenus";
            mnuTestFileMenus.Text = "File Menus";
            //
            // mnuTestFullTest
            //
            mnuTestFullTest.Name = "mnuTestFullTest";
            mnuTestFullTest.Text = "Full Test";
            //
            // mnuTestGraphicalObjects
            //
            mnuTestGraphicalObjects.Name = "mnuTestGraphicalObjects";
            mnuTestGraphicalObjects.Text = "Graphical Objects";
            //
            // mnuTestIndicators
            //
            mnuTestIndicators.Name = "mnuTestIndicators";
            mnuTestIndicators.Text = "Indicators";
            //
            // mnuTestLinks
            //
            mnuTestLinks.Name = "mnuTestLinks";
            mnuTestLinks.Text = "Links";
            //
            // mnuTestMeasurements
            //
            mnuTestMeasurements.DropDownItems.AddRange(new ToolStripItem[] {mnuTestMeasurementsAllShortRun, mnuTestMeasurementsAllFullRun, mnuTestMeasurementsSeparator});
            mnuTestMeasurements.Name = "mnuTestMeasurements";
            mnuTestMeasurements.Text = "Measurements";
            //
            // mnuTestMeasurementsAllShortRun
            //
            mnuTestMeasurementsAllShortRun.Name = "mnuTestMeasurementsAllShortRun";
            mnuTestMeasurementsAllShortRun.Text = "All Short Run";
            //
            // mnuTestMeasurementsAllFullRun
            //
            mnuTestMeasurementsAllFullRun.Name = "mnuTestMeasurementsAllFullRun";
            mnuTestMeasurementsAllFullRun.Text = "All Full Run";
            //
            // mnuTestMeasurementsSeparator
            //
            mnuTestMeasurementsSeparator.Name = "mnuTestMeasurementsSeparator";
            mnuTestMeasurementsSeparator.Visible = false;
            //
            // mnuTestPageUpDown
            //
            mnuTestPageUpDown.Name = "mnuTestPageUpDown";
            mnuTestPageUpDown.Text = "Page Up/Down";
            //
            // mnuTestProfiles
            //
            mnuTestProfiles.Name = "mnuTestProfiles";
            mnuTestProfiles.Text = "Profiles";
            //
            // mnuTestSizing
            //
            mnuTestSizing.Name = "mnuTestSizing";
            mnuTestSizing.Text = "Sizing";
            //
            // mnuTestSmoke
            //
            mnuTestSmoke.Name = "mnuTestSmoke";
            mnuTestSmoke.Text = "Smoke";
            //
            // mnuTestTBOs
            //
            mnuTestTBOs.Name = "mnuTestTBOs";
            mnuTestTBOs.Text = "TBOs";
            //
            // mnuTestTransforms
            //
            mnuTestTransforms.Name = "mnuTestTransforms";
            mnuTestTransforms.Text = "Transforms";
            //
            // mnuTestUserInterface
            //
            mnuTestUserInterface.DropDownItems.AddRange(new ToolStripItem[] {mnuTestUserInterfaceRandom, mnuTestUserInterfaceSpecificRandom});
            mnuTestUserInterface.Name = "mnuTestUserInterface";
            mnuTestUserInterface.Text = "User Interface";
            //
            // mnuTestUserInterfaceRandom
            //
            mnuTestUserInterfaceRandom.Name = "mnuTestUserInterfaceRandom";
            mnuTestUserInterfaceRandom.Text = "Random";
            //
            // mnuTestUserInterfaceSpecificRandom
            //
            mnuTestUserInterfaceSpecificRandom.Name = "mnuTestUserInterfaceSpecificRandom";
            mnuTestUserInterfaceSpecificRandom.Text = "Specific Random";
            //
            // mnuHelp
            //
            mnuHelp.DropDownItems.AddRange(new ToolStripItem[] {mnuHelpTutorials, mnuHelpContents, mnuHelpIndicatorsSystems, mnuHelpManuals, mnuWhatsNew, mnuHelpDalrizaOnTheWeb, mnuHelpSeparator2, mnuHelpRegistration, mnuHelpSeparator1, mnuHelpAbout});
            mnuHelp.Name = "mnuHelp";
            mnuHelp.Text = "&Help";
            //
            // mnuHelpTutorials
            //
            mnuHelpTutorials.Name = "mnuHelpTutorials";
            mnuHelpTutorials.Text = "&Tutorials";
            //
            // mnuHelpContents
            //
            mnuHelpContents.Name = "mnuHelpContents";
            mnuHelpContents.Text = "&Contents";
            //
            // mnuHelpIndicatorsSystems
            //
            mnuHelpIndicatorsSystems.Name = "mnuHelpIndicatorsSystems";
            mnuHelpIndicatorsSystems.Text = "&Indicators and Systems";
            //
            // mnuHelpManuals
            //
            mnuHelpManuals.DropDownItems.AddRange(new ToolStripItem[] {mnuHelpManual0});
            mnuHelpManuals.Name = "mnuHelpManuals";
            mnuHelpManuals.Text = "&Manuals";
            mnuHelpManuals.Visible = false;
            //
            // mnuHelpManual0
            //
            mnuHelpManual0.Name = "mnuHelpManual0";
            mnuHelpManual0.Text = "Manual";
            mnuHelpManual0.Visible = false;
            mnuHelpManual0.Click += new EventHandler(mnuHelpManual_Click);
            //
            // mnuWhatsNew
            //
            mnuWhatsNew.Name = "mnuWhatsNew";
            mnuWhatsNew.Text = "&What's New";
            //
            // mnuHelpDalrizaOnTheWeb
            //
            mnuHelpDalrizaOnTheWeb.DropDownItems.AddRange(new ToolStripItem[] {mnuHelpVisualTraderHome, mnuHelpTechnicalSupport, mnuHelpForum, mnuHelpDalrizaClub});
            mnuHelpDalrizaOnTheWeb.Name = "mnuHelpDalrizaOnTheWeb";
            mnuHelpDalrizaOnTheWeb.Text = "Dalriza on the We&b";
            //
            // mnuHelpVisualTraderHome
            //
            mnuHelpVisualTraderHome.Name = "mnuHelpVisualTraderHome";
            mnuHelpVisualTraderHome.Text = "&VisualTrader Home";
            //
            // mnuHelpTechnicalSupport
            //
            mnuHelpTechnicalSupport.Name = "mnuHelpTechnicalSupport";
            mnuHelpTechnicalSupport.Text = "Technical &Support";
            //
            // mnuHelpForum
            //
            mnuHelpForum.Name = "mnuHelpForum";
            mnuHelpForum.Text = "&Forum";
            //
            // mnuHelpDalrizaClub
            //
            mnuHelpDalrizaClub.Name = "mnuHelpDalrizaClub";
            mnuHelpDalrizaClub.Text = "Dalriza &Club";
            //
            // mnuHelpSeparator2
            //
            mnuHelpSeparator2.Name = "mnuHelpSeparator2";
            //
            // mnuHelpRegistration
            //
            mnuHelpRegistration.Name = "mnuHelpRegistration";
            mnuHelpRegistration.Text = "&Registration...";
            //
            // mnuHelpSeparator1
            //
            mnuHelpSeparator1.Name = "mnuHelpSeparator1";
            //
            // mnuHelpAbout
            //
            mnuHelpAbout.Name = "mnuHelpAbout";
            mnuHelpAbout.Text = "&About...";
            //
            // txtSymbol
            //
            txtSymbol.Location = new System.Drawing.Point(0, 24);
            txtSymbol.Name = "txtSymbol";
            txtSymbol.Size = new System.Drawing.Size(100, 20);
            txtSymbol.TabIndex = 0;
            //
            // mdiMain
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(1016, 713);
            Controls.Add(txtSymbol);
            Controls.Add(mnuMain);
            IsMdiContainer = true;
            MainMenuStrip = mnuMain;
            Name = "mdiMain";
            Text = "VisualTrader 7.0";
            mnuMain.ResumeLayout(false);
            mnuMain.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
