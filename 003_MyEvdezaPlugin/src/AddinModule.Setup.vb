Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports ObroVik.MSO
Imports ObroVik.WD
Imports ObroVik.XL
Imports ObroVik.PP

Partial Public Class AddinModule
    Inherits OBDELIXAddinModule


#Region "COM Registration"


    ''' <summary>
    '''  Adds the information about the add-in to the system registry while you register the compiled add-in in the Windows system registry for the types of Microsoft Office host applications supported by the add-in.
    ''' </summary>
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ' The ComRegisterFunction attribute makes COM registration call this shared method with
        ' the type being registered, which is passed unchanged to the base module's routine.
        OBDELIXRegister(t)
    End Sub

    ''' <summary>
    '''  Removes the information about the add-in from the system registry while you unregister the add-in in the Windows system registry.
    ''' </summary>
    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ' Counterpart of AddinRegister: COM unregistration calls this through the
        ' ComUnregisterFunction attribute, and the type goes unchanged to the base routine.
        OBDELIXUnregister(t)
    End Sub

#End Region

    ''' <summary>
    ''' Adds no behaviour of its own; the base call must remain so the inherited uninstall logic
    ''' still runs.
    ''' </summary>
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()

    End Sub

    Private Sub InitializeComponent()
        Application.EnableVisualStyles()

        Me.components = New System.ComponentModel.Container

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))

        Me.EvdezaRibbon = New ObroVik.MSO.OBDELIXRibbonTab(Me.components)

        Me.ObdelixRibbonGroup3 = New ObroVik.MSO.OBDELIXRibbonGroup(Me.components)
        Me.ObdelixRibbonopen = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)

        Me.ObdelixRibbonlocal = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)

        Me.ObdelixRibbonGroup1 = New ObroVik.MSO.OBDELIXRibbonGroup(Me.components)
        Me.ObdelixRibbonsave = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)
        Me.ObdelixRibbonsaveas = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)
        Me.ObdelixRibbonconflictbutton = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)


        Me.ObdelixRibbonGroup2 = New ObroVik.MSO.OBDELIXRibbonGroup(Me.components)
        Me.ObdelixRibbonsignout = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)


        Me.ObdelixRibbonsignin = New ObroVik.MSO.OBDELIXRibbonButton(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)

        Me.obdelixExcelEvents = New ObroVik.MSO.OBDELIXExcelAppEvents(Me.components)

        Me.obdelixWordEvents = New ObroVik.MSO.OBDELIXWordAppEvents(Me.components)

        Me.ObdelixExcelTaskPanesManager1 = New ObroVik.XL.OBDELIXExcelTaskPanesManager(Me.components)


        Me.ObdelixExcelTaskPanesCollectionItem3 = New ObroVik.XL.OBDELIXExcelTaskPanesCollectionItem(Me.components)

        Me.ObdelixWordTaskPanesManager1 = New ObroVik.WD.OBDELIXWordTaskPanesManager(Me.components)


        Me.ObdelixWordTaskPanesCollectionItem2 = New ObroVik.WD.OBDELIXWordTaskPanesCollectionItem(Me.components)

        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.EvdezaCommandBar = New ObroVik.MSO.OBDELIXCommandBar(Me.components)

        Me.signoutbutton = New ObroVik.MSO.OBDELIXCommandBarButton(Me.components)
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.signinButton = New ObroVik.MSO.OBDELIXCommandBarButton(Me.components)
        Me.fromzohobutton = New ObroVik.MSO.OBDELIXCommandBarButton(Me.components)
        Me.fromlocalbutton = New ObroVik.MSO.OBDELIXCommandBarButton(Me.components)
        Me.savebutton = New ObroVik.MSO.OBDELIXCommandBarButton(Me.components)
        Me.saveasbutton = New ObroVik.MSO.OBDELIXCommandBarButton(Me.components)


        Me.ObdelixPowerPointTaskPanesManager1 = New ObroVik.PP.OBDELIXPowerPointTaskPanesManager(Me.components)

        Me.ObdelixPowerPointTaskPanesCollectionItem1 = New ObroVik.PP.OBDELIXPowerPointTaskPanesCollectionItem(Me.components)

        Me.obdelixPowerPointEvents = New ObroVik.MSO.OBDELIXPowerPointAppEvents(Me.components)


        Me.EvdezaRibbon.Caption = "Evdeza"
        Me.EvdezaRibbon.Controls.Add(Me.ObdelixRibbonGroup3)
        Me.EvdezaRibbon.Controls.Add(Me.ObdelixRibbonGroup1)
        Me.EvdezaRibbon.Controls.Add(Me.ObdelixRibbonGroup2)

        Me.EvdezaRibbon.Id = "obdelixRibbonTab_2f988547072d490da8d969f5c2335e91"
        Me.EvdezaRibbon.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)
        Me.ObdelixRibbonGroup3.Caption = My.Resources.commonresource.ribbon_document
        Me.ObdelixRibbonGroup3.Controls.Add(Me.ObdelixRibbonopen)
        Me.ObdelixRibbonGroup3.Controls.Add(Me.ObdelixRibbonlocal)
        Me.ObdelixRibbonGroup3.Id = "obdelixRibbonGroup_c992d674a8d04e23a41a30540d9f29d5"
        Me.ObdelixRibbonGroup3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonGroup3.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)
        Me.ObdelixRibbonGroup3.ScreenTip = "Evdeza Documents"




        Me.ObdelixRibbonopen.Caption = My.Resources.commonresource.ribbon_frmdocs
        Me.ObdelixRibbonopen.Enabled = False
        Me.ObdelixRibbonopen.Id = "obdelixRibbonButton_698cce9b5fcb4ffa9bf1531fe74e5bb9"
        Me.ObdelixRibbonopen.Image = 6
        Me.ObdelixRibbonopen.ImageList = Me.ImageList2
        Me.ObdelixRibbonopen.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonopen.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)


        Me.ObdelixRibbonopen.ScreenTip = "Open the documents from Evdeza"

        Me.ObdelixRibbonopen.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large

        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "Settings.png")
        Me.ImageList2.Images.SetKeyName(1, "save.png")
        Me.ImageList2.Images.SetKeyName(2, "open.png")
        Me.ImageList2.Images.SetKeyName(3, "logout.png")
        Me.ImageList2.Images.SetKeyName(4, "login.png")
        Me.ImageList2.Images.SetKeyName(5, "open-local-doc.png")
        Me.ImageList2.Images.SetKeyName(6, "open-evdeza-doc.png")
        Me.ImageList2.Images.SetKeyName(7, "openicon.png")
        Me.ImageList2.Images.SetKeyName(8, "folder-icon.png")
        Me.ImageList2.Images.SetKeyName(9, "doc-icon.png")
        Me.ImageList2.Images.SetKeyName(10, "excel-icon.png")
        Me.ImageList2.Images.SetKeyName(11, "saveas2.png")
        Me.ImageList2.Images.SetKeyName(12, "openiconyellow.png")
        Me.ImageList2.Images.SetKeyName(13, "openiconyellownew.png")


        Me.ObdelixRibbonlocal.Caption = My.Resources.commonresource.ribbon_local
        Me.ObdelixRibbonlocal.Enabled = False
        Me.ObdelixRibbonlocal.Id = "obdelixRibbonButton_f08586b8f5c747039eb2de4ac7efc052"
        Me.ObdelixRibbonlocal.Image = 5

        Me.ObdelixRibbonlocal.ImageList = Me.ImageList2
        Me.ObdelixRibbonlocal.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonlocal.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)

        Me.ObdelixRibbonlocal.ScreenTip = "Open the local document folder"
        Me.ObdelixRibbonlocal.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large


        Me.ObdelixRibbonGroup1.Caption = My.Resources.commonresource.ribbon_save
        Me.ObdelixRibbonGroup1.Controls.Add(Me.ObdelixRibbonsave)
        Me.ObdelixRibbonGroup1.Controls.Add(Me.ObdelixRibbonsaveas)
        Me.ObdelixRibbonGroup1.Controls.Add(Me.ObdelixRibbonconflictbutton)
        Me.ObdelixRibbonGroup1.Id = "obdelixRibbonGroup_c8b187e6556645bcbc90faf7689b3c00"
        Me.ObdelixRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonGroup1.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)

        Me.ObdelixRibbonsave.Caption = My.Resources.commonresource.ribbon_save
        Me.ObdelixRibbonsave.Enabled = False
        Me.ObdelixRibbonsave.Id = "obdelixRibbonButton_bb0cabaf79bb4e0ab15844d4c3922306"
        Me.ObdelixRibbonsave.ImageMso = "FileSave"
        Me.ObdelixRibbonsave.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonsave.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)

        Me.ObdelixRibbonsave.ScreenTip = "Save the document in the evdeza"
        Me.ObdelixRibbonsave.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large


        Me.ObdelixRibbonsaveas.Caption = My.Resources.commonresource.ribbon_saveas
        Me.ObdelixRibbonsaveas.Enabled = False
        Me.ObdelixRibbonsaveas.Id = "obdelixRibbonButton_ff9e3d172ba54dbc96e937d03e8222ab"
        Me.ObdelixRibbonsaveas.ImageMso = "FileSaveAs"
        Me.ObdelixRibbonsaveas.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonsaveas.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)


        Me.ObdelixRibbonsaveas.ScreenTip = "Save a copy of this document to Evdeza"
        Me.ObdelixRibbonsaveas.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large

        Me.ObdelixRibbonconflictbutton.Caption = "Resolve Conflict"
        Me.ObdelixRibbonconflictbutton.Enabled = False
        Me.ObdelixRibbonconflictbutton.Id = "obdelixRibbonButton_661e3960a92243fdaa03452ba192038c"
        Me.ObdelixRibbonconflictbutton.ImageMso = "FileSave"
        Me.ObdelixRibbonconflictbutton.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonconflictbutton.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)
        Me.ObdelixRibbonconflictbutton.ScreenTip = "Drop the newer-version mark and save the document in the evdeza"
        Me.ObdelixRibbonconflictbutton.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large


        Me.ObdelixRibbonGroup2.Caption = My.Resources.commonresource.ribbon_credent
        Me.ObdelixRibbonGroup2.Controls.Add(Me.ObdelixRibbonsignout)
        Me.ObdelixRibbonGroup2.Controls.Add(Me.ObdelixRibbonsignin)
        Me.ObdelixRibbonGroup2.Id = "obdelixRibbonGroup_f059132db8444af4904d65896867a631"
        Me.ObdelixRibbonGroup2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonGroup2.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)

        Me.ObdelixRibbonsignout.Caption = My.Resources.commonresource.Wordcustompane_signout
        Me.ObdelixRibbonsignout.Enabled = False
        Me.ObdelixRibbonsignout.Id = "obdelixRibbonButton_e36d76884dad4015b6dc71f567b08c95"
        Me.ObdelixRibbonsignout.Image = 3
        Me.ObdelixRibbonsignout.ImageList = Me.ImageList2
        Me.ObdelixRibbonsignout.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonsignout.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)

        Me.ObdelixRibbonsignout.ScreenTip = "Sign Out from the Evdeza"

        Me.ObdelixRibbonsignout.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large


        Me.ObdelixRibbonsignout.Visible = False


        Me.ObdelixRibbonsignin.Caption = My.Resources.commonresource.ribbon_signin
        Me.ObdelixRibbonsignin.Id = "obdelixRibbonButton_9b45b636ed6f4ab19a90deeb1f848467"
        Me.ObdelixRibbonsignin.Image = 4
        Me.ObdelixRibbonsignin.ImageList = Me.ImageList2
        Me.ObdelixRibbonsignin.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.ObdelixRibbonsignin.Ribbons = CType(5767168, ObroVik.MSO.OBDELIXRibbons)

        Me.ObdelixRibbonsignin.ScreenTip = "Sign In to Evdeza"
        Me.ObdelixRibbonsignin.Size = ObroVik.MSO.OBDELIXRibbonXControlSize.Large


        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.White
        Me.ImageList1.Images.SetKeyName(0, "signin.png")
        Me.ImageList1.Images.SetKeyName(1, "signout.png")
        Me.ImageList1.Images.SetKeyName(2, "aboutus.jpg")
        Me.ImageList1.Images.SetKeyName(3, "dashboard.png")
        Me.ImageList1.Images.SetKeyName(4, "portrait.jpg")
        Me.ImageList1.Images.SetKeyName(5, "hello.bmp")
        Me.ImageList1.Images.SetKeyName(6, "icon-writer.ico")
        Me.ImageList1.Images.SetKeyName(7, "True Color.bmp")
        Me.ImageList1.Images.SetKeyName(8, "saveas2.png")

        Me.ObdelixExcelTaskPanesManager1.Items.Add(Me.ObdelixExcelTaskPanesCollectionItem3)
        Me.ObdelixExcelTaskPanesManager1.SetOwner(CType(Me, System.ComponentModel.IComponent))


        Me.ObdelixExcelTaskPanesCollectionItem3.AllowedDropPositions = ObroVik.XL.OBDELIXExcelAllowedDropPositions.ExcelMsoDockLeft
        Me.ObdelixExcelTaskPanesCollectionItem3.Position = ObroVik.XL.OBDELIXExcelTaskPanePosition.OfficeMsoCTPDockPositionLeft
        Me.ObdelixExcelTaskPanesCollectionItem3.Splitter = ObroVik.XL.OBDELIXExcelSplitter.None
        Me.ObdelixExcelTaskPanesCollectionItem3.TaskPaneClassName = "MyEvdezaPlugin.OBDELIXExcelTaskPane2"
        Me.ObdelixExcelTaskPanesCollectionItem3.UseOfficeThemeForBackground = True

        Me.ObdelixWordTaskPanesManager1.Items.Add(Me.ObdelixWordTaskPanesCollectionItem2)
        Me.ObdelixWordTaskPanesManager1.SetOwner(CType(Me, System.ComponentModel.IComponent))

        Me.ObdelixWordTaskPanesCollectionItem2.AllowedDropPositions = ObroVik.WD.OBDELIXWordAllowedDropPositions.MsoCTPDockPositionLeft
        Me.ObdelixWordTaskPanesCollectionItem2.Position = ObroVik.WD.OBDELIXWordTaskPanePosition.MsoCTPDockPositionLeft
        Me.ObdelixWordTaskPanesCollectionItem2.Splitter = ObroVik.WD.OBDELIXWordSplitter.None
        Me.ObdelixWordTaskPanesCollectionItem2.TaskPaneClassName = "MyEvdezaPlugin.OBDELIXWordTaskPane1"
        Me.ObdelixWordTaskPanesCollectionItem2.UseOfficeThemeForBackground = True


        Me.EvdezaCommandBar.CommandBarName = "EvdezaCommandbar"
        Me.EvdezaCommandBar.CommandBarTag = "4168ccdb-2b70-41e7-84ef-9acdc900f40e"
        Me.EvdezaCommandBar.Controls.Add(Me.signoutbutton)
        Me.EvdezaCommandBar.Controls.Add(Me.signinButton)
        Me.EvdezaCommandBar.Controls.Add(Me.fromzohobutton)
        Me.EvdezaCommandBar.Controls.Add(Me.fromlocalbutton)
        Me.EvdezaCommandBar.Controls.Add(Me.savebutton)
        Me.EvdezaCommandBar.Controls.Add(Me.saveasbutton)
        Me.EvdezaCommandBar.Position = ObroVik.MSO.OBDELIXMsoBarPosition.msoBarFloating
        Me.EvdezaCommandBar.Protection = ObroVik.MSO.OBDELIXMsoBarProtection.msoBarNoChangeVisible
        Me.EvdezaCommandBar.Temporary = True
        Me.EvdezaCommandBar.UpdateCounter = 34


        Me.signoutbutton.Caption = My.Resources.commonresource.Wordcustompane_signout
        Me.signoutbutton.ControlTag = "7fe3d336-5024-435f-b1c9-dafa6bda7398"
        Me.signoutbutton.DisableStandardAction = True
        Me.signoutbutton.Enabled = False
        Me.signoutbutton.FaceID = 1017
        Me.signoutbutton.Height = 5
        Me.signoutbutton.HyperlinkType = ObroVik.MSO.OBDELIXMsoCommandBarButtonHyperlinkType.msoCommandBarButtonHyperlinkInsertPicture
        Me.signoutbutton.ImageList = Me.ImageList3
        Me.signoutbutton.ImageTransparentColor = Drawing.Color.Transparent
        Me.signoutbutton.State = ObroVik.MSO.OBDELIXMsoButtonState.msoButtonMixed
        Me.signoutbutton.Style = ObroVik.MSO.OBDELIXMsoButtonStyle.msoButtonIconAndWrapCaption
        Me.signoutbutton.Temporary = True
        Me.signoutbutton.UpdateCounter = 66
        Me.signoutbutton.Visible = False
        Me.ImageList3.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList3.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList3.TransparentColor = Drawing.Color.Transparent

        Me.signinButton.Caption = My.Resources.commonresource.ribbon_signin
        Me.signinButton.ControlTag = "b57d7f50-7fa3-4dec-b0c7-5314826fab9b"
        Me.signinButton.DisableStandardAction = True
        Me.signinButton.FaceID = 1018
        Me.signinButton.Height = 5
        Me.signinButton.ImageTransparentColor = Drawing.Color.Transparent
        Me.signinButton.OlItemTypeAction = ObroVik.MSO.ADXOLItemTypeAction.olNote
        Me.signinButton.Style = ObroVik.MSO.OBDELIXMsoButtonStyle.msoButtonIconAndCaption
        Me.signinButton.Temporary = True
        Me.signinButton.UpdateCounter = 38


        Me.fromzohobutton.Caption = String.Format("{0}{1}", My.Resources.commonresource.docswin_open, My.Resources.commonresource.ribbon_frmdocs)
        Me.fromzohobutton.ControlTag = "f5b9bffe-3874-4fa4-b427-09116cb02c14"
        Me.fromzohobutton.DisableStandardAction = True
        Me.fromzohobutton.Enabled = False
        Me.fromzohobutton.FaceID = 1015
        Me.fromzohobutton.Height = 5
        Me.fromzohobutton.ImageTransparentColor = Drawing.Color.Transparent
        Me.fromzohobutton.Style = ObroVik.MSO.OBDELIXMsoButtonStyle.msoButtonIconAndCaption
        Me.fromzohobutton.Temporary = True
        Me.fromzohobutton.UpdateCounter = 34


        Me.fromlocalbutton.Caption = String.Format("{0}{1}", My.Resources.commonresource.docswin_open, My.Resources.commonresource.ribbon_local)
        Me.fromlocalbutton.ControlTag = "d82b8761-76f9-4cb4-90b8-5094716f4733"
        Me.fromlocalbutton.DisableStandardAction = True
        Me.fromlocalbutton.Enabled = False
        Me.fromlocalbutton.FaceID = 2937
        Me.fromlocalbutton.Height = 5
        Me.fromlocalbutton.ImageTransparentColor = Drawing.Color.Transparent
        Me.fromlocalbutton.Style = ObroVik.MSO.OBDELIXMsoButtonStyle.msoButtonIconAndCaption
        Me.fromlocalbutton.Temporary = True
        Me.fromlocalbutton.UpdateCounter = 35


        Me.savebutton.Caption = My.Resources.commonresource.ribbon_save
        Me.savebutton.ControlTag = "5889f506-2cf3-4986-89cd-2328061181cc"
        Me.savebutton.DisableStandardAction = True
        Me.savebutton.Enabled = False
        Me.savebutton.FaceID = 1975
        Me.savebutton.Height = 5
        Me.savebutton.ImageTransparentColor = Drawing.Color.Transparent
        Me.savebutton.Style = ObroVik.MSO.OBDELIXMsoButtonStyle.msoButtonIconAndCaption
        Me.savebutton.Temporary = True
        Me.savebutton.UpdateCounter = 32


        Me.saveasbutton.Caption = My.Resources.commonresource.ribbon_saveas
        Me.saveasbutton.ControlTag = "b19ac347-539a-4b94-a4fc-ce34bcdde8a4"
        Me.saveasbutton.DisableStandardAction = True
        Me.saveasbutton.Enabled = False
        Me.saveasbutton.FaceID = 455
        Me.saveasbutton.Height = 5
        Me.saveasbutton.ImageTransparentColor = Drawing.Color.Transparent
        Me.saveasbutton.Style = ObroVik.MSO.OBDELIXMsoButtonStyle.msoButtonIconAndCaption
        Me.saveasbutton.Temporary = True
        Me.saveasbutton.UpdateCounter = 41


        Me.ObdelixPowerPointTaskPanesManager1.Items.Add(Me.ObdelixPowerPointTaskPanesCollectionItem1)
        Me.ObdelixPowerPointTaskPanesManager1.SetOwner(CType(Me, System.ComponentModel.IComponent))

        Me.ObdelixPowerPointTaskPanesCollectionItem1.AllowedDropPositions = ObroVik.PP.OBDELIXPowerPointAllowedDropPositions.PpMsoCTPDockPositionLeft
        Me.ObdelixPowerPointTaskPanesCollectionItem1.Position = ObroVik.PP.OBDELIXPowerPointTaskPanePosition.OfficeMsoCTPDockPositionLeft
        Me.ObdelixPowerPointTaskPanesCollectionItem1.RegionBorder = ObroVik.PP.OBDELIXRegionBorderStyle.ScpsbNone
        Me.ObdelixPowerPointTaskPanesCollectionItem1.TaskPaneClassName = "MyEvdezaPlugin.OBDELIXPowerPointTaskPane1"
        Me.ObdelixPowerPointTaskPanesCollectionItem1.UseOfficeThemeForBackground = True


        Me.AddinName = "Evdeza Office Plugin"


        Me.RegisterForAllUsers = True

        Me.SupportedApps = ObroVik.MSO.OBDELIXOfficeHostApp.ohaExcel Or ObroVik.MSO.OBDELIXOfficeHostApp.ohaWord Or ObroVik.MSO.OBDELIXOfficeHostApp.ohaPowerPoint


    End Sub

    ''' <summary>
    ''' Required by the Visual Inherit feature of Visual Studio .NET. Do not use it.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer

        ' Creates the container on first request so callers never receive Nothing.
        If components Is Nothing Then _
        components = New System.ComponentModel.Container
        Return components

    End Function

    ''' <summary>
    ''' The base constructor runs first, then the language step, then InitializeComponent creates
    ''' every ribbon and command bar field. getstatus and the click handlers use those fields, so
    ''' calling them earlier would hit unset fields.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Runs before InitializeComponent, which reads every caption from
        ' My.Resources.commonresource once; anything that affects those captions must happen
        ' first.
        languageselection()
        InitializeComponent()

    End Sub

#Region "Properties"

    Public ReadOnly Property ExcelApp() As Excel._Application
        Get
            ' Valid only when hosted in Excel; in Word or PowerPoint the cast fails.
            Return CType(Me.HostApplication, Excel._Application)
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as ExcelApp: the cast only succeeds when the host is Word.
    ''' </summary>
    Public ReadOnly Property WordApp() As Word._Application
        Get
            Return CType(Me.HostApplication, Word._Application)
        End Get
    End Property


    ''' <summary>
    ''' Same pattern as ExcelApp: the cast only succeeds when the host is PowerPoint.
    ''' </summary>
    Public ReadOnly Property PowerPointApp() As PowerPoint._Application
        Get
            Return CType(Me.HostApplication, PowerPoint._Application)
        End Get

    End Property

#End Region


    ''' <summary>
    ''' Syncs the ribbon and command bar with login state. Later blocks override earlier ones, so
    ''' the login-only save settings are then narrowed by Word or Excel document permission.
    ''' </summary>
    Public Sub getstatus(ByVal authorname As String)
        ' Each control is first set from gloginsuccess alone, and the host-specific blocks further
        ' down then refine only Save and Save As. Resolve Conflict is never touched after the
        ' login block, so it follows login state only.
        Try

            ' Sign-in and sign-out controls are kept mutually exclusive; exactly one pair is
            ' visible.
            If gloginsuccess = True Then
                ' The ribbon control and its command bar twin are always set together, so the two
                ' interfaces show the same state.
                ObdelixRibbonsignin.Enabled = False
                ObdelixRibbonsignin.Visible = False
                signinButton.Visible = False
                signinButton.Enabled = False

            ElseIf gloginsuccess = False Then
                ObdelixRibbonsignin.Enabled = True
                ObdelixRibbonsignin.Visible = True
                signinButton.Visible = True
                signinButton.Enabled = True
            End If

            If gloginsuccess = True Then
                ObdelixRibbonsignout.Enabled = True
                ObdelixRibbonsignout.Visible = True
                signoutbutton.Enabled = True
                signoutbutton.Visible = True
            Else
                ObdelixRibbonsignout.Enabled = False
                ObdelixRibbonsignout.Visible = False
                signoutbutton.Enabled = False
                signoutbutton.Visible = False
            End If

            ' The local open controls depend on login only; document or workbook permission never
            ' changes them.
            If gloginsuccess = True Then
                ObdelixRibbonlocal.Enabled = True
                fromlocalbutton.Enabled = True
            Else
                ObdelixRibbonlocal.Enabled = False
                fromlocalbutton.Enabled = False
            End If

            ' Login state alone decides the starting value here. In Word or Excel, the permission
            ' checks below may switch Save and Save As off again.
            If gloginsuccess = True Then

                ObdelixRibbonsaveas.Enabled = True
                ObdelixRibbonsave.Enabled = True
                ObdelixRibbonconflictbutton.Enabled = True
                savebutton.Enabled = True
                saveasbutton.Enabled = True
            Else
                ObdelixRibbonsaveas.Enabled = False
                ObdelixRibbonsave.Enabled = False
                ObdelixRibbonconflictbutton.Enabled = False
                savebutton.Enabled = False
                saveasbutton.Enabled = False
            End If

            ' Open from Evdeza follows login only, on both the ribbon and the command bar.
            If gloginsuccess = True Then
                ObdelixRibbonopen.Enabled = True
                fromzohobutton.Enabled = True
            Else
                ObdelixRibbonopen.Enabled = False
                fromzohobutton.Enabled = False
            End If

            ' Host name is compared case-insensitively. Any other host, such as PowerPoint, keeps
            ' the login-only save state and gets no side pane refresh here.
            If StrComp(typeofobject, "Word", CompareMethod.Text) = 0 Then
                ' Example: logged in with documentpermission False disables Save and Save As on
                ' the ribbon and the command bar. Open, Local and Resolve Conflict stay enabled
                ' from the blocks above.
                If gloginsuccess = True And documentpermission = True Then

                    ObdelixRibbonsave.Enabled = True
                    ObdelixRibbonsaveas.Enabled = True

                    savebutton.Enabled = True
                    saveasbutton.Enabled = True
                ElseIf gloginsuccess = True And Not documentpermission = True Then

                    ObdelixRibbonsave.Enabled = False
                    ObdelixRibbonsaveas.Enabled = False
                    savebutton.Enabled = False
                    saveasbutton.Enabled = False
                Else
                    ' This branch is reached only when the first two conditions fail, and in that
                    ' case Save and Save As end up disabled.
                    If gloginsuccess = True Then
                        ObdelixRibbonsave.Enabled = True
                        ObdelixRibbonsaveas.Enabled = True
                        savebutton.Enabled = True
                        saveasbutton.Enabled = True
                    Else

                        ObdelixRibbonsave.Enabled = False
                        ObdelixRibbonsaveas.Enabled = False
                        savebutton.Enabled = False
                        saveasbutton.Enabled = False
                    End If
                End If
                ' GetObject binds to the running Word instance and throws if none is found, which
                ' the handler below catches. The side pane loads only when at least one document
                ' is open.
                Dim WordExObj As Word.Application = CType(GetObject(, "Word.Application"), Word.Application)
                ' With no open document the pane call is skipped, so the controls still update but
                ' authorname goes unused.
                If CType(WordExObj, Word._Application).Documents.Count > 0 Then
                    wordsidecontrolwindow(authorname)
                End If


            ElseIf StrComp(typeofobject, "Excel", CompareMethod.Text) = 0 Then

                ' When not logged in, neither branch runs, and the save controls keep the disabled
                ' state set above.
                If gloginsuccess = True And workbookpermission = True Then
                    ObdelixRibbonsave.Enabled = True
                    ObdelixRibbonsaveas.Enabled = True
                    savebutton.Enabled = True
                    saveasbutton.Enabled = True
                ElseIf gloginsuccess = True And Not workbookpermission = True Then
                    ObdelixRibbonsave.Enabled = False
                    ObdelixRibbonsaveas.Enabled = False
                    savebutton.Enabled = False
                    saveasbutton.Enabled = False

                End If
                ' Unlike the Word branch, this pane loader runs on every Excel call, whatever the
                ' login state and whether or not a workbook is open.
                excelsidecontrolwindowload(authorname)

            End If

        Catch ex As Exception

            ' Errors are only shown when the log level is "Info"; at any other level they are
            ' swallowed and the controls may be left partly updated.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                ' The message text is shown in one window and the stack trace in a second window,
                ' each prefixed with the same text.
                Showmsgwindow("Error occured while loading ribbon" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error occured while loading ribbon" & ex.StackTrace, logger.WarningMessage)

            End If

        End Try
    End Sub
    ''' <summary>
    ''' The pressed argument is ignored. All sign-in work is in sideloginroutine, and any exception
    ''' it raises is turned into message windows so it does not propagate into the host.
    ''' </summary>
    Private Sub ObdelixRibbonsignin_OnClick(ByVal sender As System.Object, ByVal control As ObroVik.MSO.IRibbonControl, ByVal pressed As Boolean) Handles ObdelixRibbonsignin.OnClick

        Try
            sideloginroutine()
        Catch ex As Exception

            ' The generic sign-in error is always shown; message and stack trace follow only at
            ' "Info" level.
            Showmsgwindow(My.Resources.commonresource.commonmsg_signinerr, logger.WarningMessage)
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while sign in to Evdeza" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error occured while sign in to Evdeza" & ex.StackTrace, logger.WarningMessage)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Logs out when the Excel event component is disposed. The ticket is cleared whether or not
    ''' the logout throws.
    ''' </summary>
    Private Sub obdelixExcelEvents_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles obdelixExcelEvents.Disposed
        Try
            ' If logoutroutine throws, control skips the next line and goes to the handler, so the
            ' handler clears the ticket as well.
            logoutroutine()
            gEvdezaTicketId = ""
        Catch ex As Exception
            gEvdezaTicketId = ""
        End Try

    End Sub



End Class
