' Declares the add-in module, exposed to COM under a fixed ProgId and Guid and built on ObroVik's
' OBDELIXAddinModule base, along with the components it holds for Word, Excel and PowerPoint.
' Every field is declared WithEvents, so methods in any part of this partial class can attach to
' its events through Handles clauses. Each field stays Nothing until something assigns it.
Imports ObroVik.MSO
Imports Jayrock.Json
Imports Microsoft.Office
Imports System.Web
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

<ProgId("MyEvdezaPlugin.AddinModule"), _
    Guid("867A7C2D-7239-4416-B0F2-F53613313486")> _
Partial Public Class AddinModule
 
    Inherits ObroVik.MSO.OBDELIXAddinModule

#Region "ObroVik automatic code"
    'Required by ObroVik - do not modify
    'the methods within this region
#Region "ObroVik Form Region"
    'Do not modify the contents of this region
    'if you use the Visual Studio.NET Windows Forms Designer
#End Region

    ''' <summary>
    ''' An IContainer disposes each component added to it when it is itself disposed.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Application-level event sources for Word; Excel and PowerPoint have matching event fields
    ''' further down.
    ''' </summary>
    Friend WithEvents obdelixWordEvents As ObroVik.MSO.OBDELIXWordAppEvents
    ''' <summary>
    ''' Task pane managers for Excel and Word; each is paired with a collection item field declared
    ''' below, as is the PowerPoint manager.
    ''' </summary>
    Friend WithEvents ObdelixExcelTaskPanesManager1 As ObroVik.XL.OBDELIXExcelTaskPanesManager
    Friend WithEvents ObdelixWordTaskPanesManager1 As ObroVik.WD.OBDELIXWordTaskPanesManager
    Friend WithEvents obdelixExcelEvents As ObroVik.MSO.OBDELIXExcelAppEvents
    ''' <summary>
    ''' Ribbon buttons and groups for the EvdezaRibbon tab; the command bar buttons further down
    ''' carry matching names for the same actions.
    ''' </summary>
    Friend WithEvents ObdelixRibbonsave As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents ObdelixRibbonopen As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents ObdelixRibbonGroup3 As ObroVik.MSO.OBDELIXRibbonGroup
    Friend WithEvents ObdelixRibbonsignout As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents ObdelixRibbonsignin As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents ObdelixRibbonGroup1 As ObroVik.MSO.OBDELIXRibbonGroup
    Friend WithEvents EvdezaRibbon As ObroVik.MSO.OBDELIXRibbonTab
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ObdelixExcelTaskPanesCollectionItem3 As ObroVik.XL.OBDELIXExcelTaskPanesCollectionItem
    Friend WithEvents ObdelixWordTaskPanesCollectionItem2 As ObroVik.WD.OBDELIXWordTaskPanesCollectionItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ObdelixRibbonlocal As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents ObdelixRibbonGroup2 As ObroVik.MSO.OBDELIXRibbonGroup
    ''' <summary>
    ''' As WithEvents fields, the open and save dialogs can have their FileOk events handled in this
    ''' class.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ObdelixRibbonsaveas As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents ObdelixRibbonconflictbutton As ObroVik.MSO.OBDELIXRibbonButton
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents EvdezaCommandBar As ObroVik.MSO.OBDELIXCommandBar
    Friend WithEvents fromzohobutton As ObroVik.MSO.OBDELIXCommandBarButton
    Friend WithEvents fromlocalbutton As ObroVik.MSO.OBDELIXCommandBarButton
    Friend WithEvents savebutton As ObroVik.MSO.OBDELIXCommandBarButton
    Friend WithEvents saveasbutton As ObroVik.MSO.OBDELIXCommandBarButton
    Friend WithEvents signoutbutton As ObroVik.MSO.OBDELIXCommandBarButton
    Friend WithEvents signinButton As ObroVik.MSO.OBDELIXCommandBarButton
    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' The PowerPoint task pane manager and its collection item mirror the Excel and Word pairs
    ''' above.
    ''' </summary>
    Friend WithEvents ObdelixPowerPointTaskPanesManager1 As ObroVik.PP.OBDELIXPowerPointTaskPanesManager
    Friend WithEvents ObdelixPowerPointTaskPanesCollectionItem1 As ObroVik.PP.OBDELIXPowerPointTaskPanesCollectionItem
    Friend WithEvents obdelixPowerPointEvents As ObroVik.MSO.OBDELIXPowerPointAppEvents
#End Region
End Class
