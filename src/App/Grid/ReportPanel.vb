Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports TabControls
Imports Spreadsheet.Rendering
Imports Grid

Namespace App.Grid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class ReportPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Called once from Dispose() with disposing True, or from the finalizer with disposing False.
    ''' Only the True path touches the component container, because its managed objects may already
    ''' be finalized on the other path.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block does not catch anything, so if _components.Dispose throws, the
        ' exception still reaches the caller after MyBase.Dispose has run.
        Try
            ' _components is Nothing unless it has been assigned, so it is checked before use.
            If disposing AndAlso _components IsNot Nothing Then
                ' Disposing the container disposes each component that was added to it, so those
                ' components need no separate Dispose call here.
                _components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base control still releases its handle and child
            ' controls even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the components registered with this container; Dispose above releases them together.
    ''' </summary>
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these fields. Assigning a new object to one of them
    ''' moves its handlers to that object, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents CMS_Grid As ContextMenuStrip
    ''' <summary>
    ''' Being Friend, these controls can be read or replaced by any code in the same assembly, not
    ''' only by this class.
    ''' </summary>
    Friend WithEvents chkHienCV_ChuaTD As CheckBox
    Friend WithEvents chkHienCV_Dung As CheckBox
    Friend WithEvents chk_HienCotHS As CheckBox
    Friend WithEvents chkHienCV_Sai As CheckBox
    Friend WithEvents CMS_State As ContextMenuStrip
    Friend WithEvents Excel2003TabPanel1 As TabStrip
    ''' <summary>
    ''' A scroll bar moved by the user reaches at most Maximum - LargeChange + 1, so any range set
    ''' on this bar has to allow for that gap.
    ''' </summary>
    Friend WithEvents HScrollBar2 As HScrollBar
    ''' <summary>
    ''' An ImageList scales every image it holds to its ImageSize, so images added here are shown at
    ''' that size whatever their source size.
    ''' </summary>
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents CutMenuItem As ToolStripMenuItem
    Friend WithEvents mnu_Copy As ToolStripMenuItem
    Friend WithEvents mnu_Paste As ToolStripMenuItem
    Friend WithEvents mnu_DanhDau_ClearAll As ToolStripMenuItem
    Friend WithEvents mnu_DanhDau_DongHienTai As ToolStripMenuItem
    Friend WithEvents mnu_DanhDau_LechDG As ToolStripMenuItem
    Friend WithEvents mnu_DungPC30 As ToolStripMenuItem
    Friend WithEvents mnu_DungPC40 As ToolStripMenuItem
    Friend WithEvents mnu_TinhLaiDGForm As ToolStripMenuItem
    Friend WithEvents mnu_TinhLaiDGAll As ToolStripMenuItem
    Friend WithEvents mnu_TinhLaiDGCT As ToolStripMenuItem
    Friend WithEvents mnu_PhanTichVua As ToolStripMenuItem
    Friend WithEvents mnu_VuaThuongPham As ToolStripMenuItem
    Friend WithEvents mnu_RowInsert As ToolStripMenuItem
    Friend WithEvents mnu_RowRemove As ToolStripMenuItem
    Friend WithEvents mnu_TraLaiDGDMForm As ToolStripMenuItem
    Friend WithEvents mnu_TraLaiDGCT As ToolStripMenuItem
    Friend WithEvents mnu_TraLaiDMCT As ToolStripMenuItem
    Friend WithEvents mnu_TraLaiDMAll As ToolStripMenuItem
    Friend WithEvents mnuS_Error As ToolStripMenuItem
    Friend WithEvents OkMenuItem As ToolStripMenuItem
    Friend WithEvents mnuS_Warnning As ToolStripMenuItem
    Friend WithEvents mnus_Clear As ToolStripMenuItem
    Friend WithEvents Panel1 As Panel
    Friend WithEvents pn_Bottom As Panel
    Friend WithEvents pn_Right As Panel
    Friend WithEvents Pic_ExpandBG As PictureBox
    Friend WithEvents Pic_Main As PictureBox
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents ToolTip1 As ToolTip

    ''' <summary>
    ''' Bitmap and Graphics both hold GDI+ resources and implement IDisposable, so code that
    ''' replaces either object must dispose the old one.
    ''' </summary>
    Private _backBuffer As Bitmap
    Private _graphics As Graphics
    Private _canvasSize As Size
    Friend TotalWidth As Integer
    Friend HeaderHeight As Integer
    Friend LineHeight As Integer
    Private _scrollOffset As Integer
    Friend FirstDataRow As Integer
    Private _isDirty As Boolean
    ''' <summary>
    ''' Both width arrays are Nothing until they are allocated, and indexing one before that throws
    ''' a NullReferenceException.
    ''' </summary>
    Friend _columnWidths As Integer()
    Friend _columnWidths2 As Integer()
    ''' <summary>
    ''' Each Font wraps a GDI+ handle and implements IDisposable, like the bitmaps above.
    ''' </summary>
    Friend _headerFont As Font
    Friend _textFont As Font
    Friend _boldFont As Font
    Friend _titleFont As Font
    Friend GridFont As Font
    Friend _italicFont As Font
    Friend _footerFont As Font
    ''' <summary>
    ''' Color is a structure whose default value is Color.Empty, so an unassigned color reports
    ''' IsEmpty as True.
    ''' </summary>
    Friend _borderColor As Color
    Friend FillColor As Color
    Friend _selectionColor As Color
    Friend _headerColor As Color
    Friend _highlightColor As Color
    Friend _errorColor As Color
    Friend _warningColor As Color
    Friend _okColor As Color
    ''' <summary>
    ''' A SolidBrush keeps its own Color, so assigning FillColor afterwards does not change what
    ''' this brush paints.
    ''' </summary>
    Friend _fillBrush As SolidBrush
    Private _gridPen As Pen
    Private _borderPen As Pen
    Private _borderPen2 As Pen
    Private _painter As SheetRenderer
    ''' <summary>
    ''' These column indexes are plain Integer fields, each 0 until assigned, so an unset index
    ''' points at the first column and does not fail.
    ''' </summary>
    Friend StatusColumn As Integer
    Friend FirstDataColumn As Integer
    Friend TypeColumn As Integer
    Friend DescriptionColumn As Integer
    Friend RowLimit As Integer
    Friend LeadColumn As Integer
    Friend SecondColumn As Integer
    Friend ThirdColumn As Integer
    Friend FourthColumn As Integer
    Friend FifthColumn As Integer
    Friend SixthColumn As Integer
    Friend CurrentColumn As Integer
    Friend RangeStart As Integer
    Friend GroupStartColumn As Integer
    Friend GroupSecondColumn As Integer
    Friend GroupThirdColumn As Integer
    Friend GroupFourthColumn As Integer
    Friend SummaryStartColumn As Integer
    Friend SummarySecondColumn As Integer
    Friend SummaryThirdColumn As Integer
    Friend SummaryFourthColumn As Integer
    Friend TailStartColumn As Integer
    Friend TailSecondColumn As Integer
    Friend TailThirdColumn As Integer
    Friend _viewportWidth As Integer
    Friend _viewportHeight As Integer
    Friend _maxScrollX As Integer
    Friend _maxScrollY As Integer
    Friend _focusRow As Integer
    Friend _focusColumn As Integer
    Friend _anchorRow As Integer
    Friend _anchorColumn As Integer
    Friend _editRow As Integer
    Friend _editColumn As Integer
    Friend _lastClickRow As Integer
    Friend _lastClickColumn As Integer
    Friend _pendingRow As Integer
    ''' <summary>
    ''' A DataTable stays Nothing until one is assigned, so its rows and columns can't be read
    ''' before then.
    ''' </summary>
    Private _dataTable As DataTable
    Private _expandIcon As Bitmap
    Private _backupImage As Bitmap
    ''' <summary>
    ''' Rectangle is a structure, so assigning this field copies the value, and changing the copy
    ''' leaves the field as it was.
    ''' </summary>
    Private _focusRectangle As Rectangle
    Friend _totalRows As Integer
    Friend LastColumn As Integer
    Friend _selectedCount As Integer
    Private _headerBrush As SolidBrush
    Private _selectionBrush As SolidBrush
    Private _hoverBrush As SolidBrush
    Friend PreviousCell As TableCell
    Private _dragStart As Point
    Private _inputText As String
    Friend TopRow As Integer
    Friend _pendingHeight As Integer
    Private _frameCounter As Integer
    Friend ColumnCount As Integer
    Friend _rowIndexes As Integer()
    ''' <summary>
    ''' A Hashtable looks keys up by Equals and GetHashCode, and its indexer returns Nothing for a
    ''' missing key instead of throwing.
    ''' </summary>
    Private _cellCache As Hashtable
    ''' <summary>
    ''' These flags start as False, the Boolean default, until code sets them.
    ''' </summary>
    Friend IsVerticalUpdate As Boolean
    Friend IsHorizontalUpdate As Boolean
    Private _isEditing As Boolean
    Private _isDirty2 As Boolean
    Private _lastMouseX As Integer
    Private _activeColumn As Integer
    Private _columnLimit As Integer
    ''' <summary>
    ''' Point is a structure whose default is (0, 0), so an unassigned origin is the top-left
    ''' corner.
    ''' </summary>
    Friend _origin As Point
    Private _contextMenuShown As Boolean

End Class
End Namespace
