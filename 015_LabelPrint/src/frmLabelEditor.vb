' Declares the label editor form's controls and the state it keeps between event handlers. The
' controls are alignment buttons and menu items, text boxes for position and size, and PowerPacks
' line and oval shapes grouped in shape containers. The state is a set of flags, points, lists,
' arrays and hashtables shared by the whole partial class. Each field here starts at its type's
' default: False, 0, an empty Point, or Nothing for strings, lists, arrays and hashtables.
Imports System.Text.RegularExpressions
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so handlers can attach through Handles clauses; assigning a different
    ''' control to any of these fields moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents btnRightLabel As System.Windows.Forms.Button
    Friend WithEvents btnLeftLabel As System.Windows.Forms.Button
    Friend WithEvents pnlMoveDataGrid As LabelPrint.MovablePanel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiAlign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAlignLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAlignCenter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAlignRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnBotomLabel As System.Windows.Forms.Button
    Friend WithEvents btnTopLabel As System.Windows.Forms.Button
    ''' <summary>
    ''' A PowerPacks shape is only drawn while it belongs to a ShapeContainer, so the oval and line
    ''' shapes below each sit under one of these containers.
    ''' </summary>
    Friend WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents OvalShape1 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents lsHorEditing2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lsHorEditing1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lsHorGeneral2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents lsHorGeneral1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Label2 As Label
    Friend WithEvents lblWidth As Label
    Friend WithEvents txtTop As TextBox
    Friend WithEvents txtLeft As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtHeigth As TextBox
    Friend WithEvents txtWidth As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents tslblLink As ToolStripStatusLabel
    Friend WithEvents btnTextCenter As Button
    Friend WithEvents btnTextAlignRight As Button
    Friend WithEvents btnTextAlignLeft As Button

    Private textInsert As Boolean
    Private found As Boolean
    Private HoriztontalfoldLines As Boolean
    Private VerticalfoldLines As Boolean
    Private clicked As Boolean
    Private resizing As Boolean
    Private fixedTextSize As Boolean
    ''' <summary>
    ''' Public, unlike the other state fields, so code outside the form can set both strings
    ''' directly; until assigned they are Nothing.
    ''' </summary>
    Public labelType, labelCategory As String
    Private tot As Integer
    Private formWidth As Integer
    Private formHeight As Integer
    Private startWidth As Integer
    Private startHeight As Integer
    Private mouseCurrentPoisiton As Point
    Private rightClickPoint As Point
    Private util As Utilities
    ''' <summary>
    ''' Typed as Object so one list can mix controls of different kinds; items must be cast back
    ''' before type-specific members are used.
    ''' </summary>
    Private selectedObjects As List(Of Object)
    Private selectPanels As List(Of Object)
    Private DefaultColor As Color
    Private startResize, EndResize As Point
    Private oloc, ocur, curPos, appSize As Point 'oloc = olde location ocur = oldcursorposition
    Private defaultCharacters As Boolean
    ''' <summary>
    ''' Dim at class level declares a private field, the same as Private.
    ''' </summary>
    Dim undoController As UndoClass
    ''' <summary>
    ''' Hashtable keys and values are Object, so reads need a cast, and indexing with a missing key
    ''' returns Nothing instead of throwing.
    ''' </summary>
    Private groupObjects As Collections.Hashtable 'used to group objects like PictureBoxes and Lines etc.
    Private nrGroups As Integer
    Private langList As Hashtable

    Private links As Hashtable
    Private datalinked As Boolean
    Private controlDragging As Boolean
    Private dragging As Boolean
    Private mousedownX, mousedownY As Integer
    Private oldStartPoint, oldEndPoint As Point
    Private shapeDragging As Boolean
    Private oldLocation As Point
    Private enlarging As Boolean
    Private firstdrag As Boolean
    Private prevMoveX, prevMoveY As Integer
    Private memory As List(Of Object)

    Private connectionType As Constants.Connections
    Private connectionString As String
    Private version As String

    ''' <summary>
    ''' Double rather than Integer, so fractional DPI values are stored without truncation.
    ''' </summary>
    Private oldDpi As Double
    Private dpi As Double
    Private scaler As Scaler
    Private dataLinkLogica As DataLinkLogica
    ''' <summary>
    ''' These arrays stay Nothing until assigned, and reading Length or an element before then
    ''' throws a NullReferenceException.
    ''' </summary>
    Private solidColors() As String
    Private smallLabels() As String
    Private wideLabels() As String
    Private yearLabels() As String
    Private foldLineNames() As String
    Private _path As String
    Private changed As Boolean
    Private loadingALabel As Boolean
    Private gridResise As Boolean
    Private sizeBottom As Boolean
    Private sizeRight As Boolean
    Private controlOrder As List(Of String)
    ''' <summary>
    ''' Size is a value type, so assigning Offset copies its width and height instead of sharing a
    ''' reference.
    ''' </summary>
    Private Offset As Size
End Class
