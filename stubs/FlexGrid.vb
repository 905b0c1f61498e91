' Stand-in for the ActiveX grid (MSFlexGrid) that FormStatus shows: ActiveX is not to be had here.
' A working grid built on the WinForms DataGridView, with only the members FormStatus calls.
Imports System.Drawing
Imports System.Windows.Forms

Namespace MSFlexGridLib
    Public Enum AlignmentSettings
        flexAlignGeneral = 9
        flexAlignCenterCenter = 4
    End Enum
End Namespace

Namespace AxMSFlexGridLib
    Public Class AxMSFlexGrid
        Inherits DataGridView

        ''' <summary>
        ''' Fixed at 15 twips a pixel, as at 96 DPI; the ActiveX grid converts by the screen's
        ''' actual resolution.
        ''' </summary>
        Private Const TWIPS_PER_PIXEL As Integer = 15
        Private m_Row As Integer
        Private m_Col As Integer

        Public Sub New()
            Me.ReadOnly = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            RowHeadersVisible = False
            ColumnHeadersVisible = False
        End Sub

        ''' <summary>Clears the text and the colours of every cell; the size stays.</summary>
        Public Sub Clear()
            For Each r As DataGridViewRow In MyBase.Rows
                For Each c As DataGridViewCell In r.Cells
                    c.Value = Nothing
                    c.Style = Nothing
                Next
            Next
        End Sub

        Public Property Cols As Integer
            Get
                Return ColumnCount
            End Get
            Set(ByVal value As Integer)
                ColumnCount = value
            End Set
        End Property

        Public Shadows Property Rows As Integer
            Get
                Return RowCount
            End Get
            Set(ByVal value As Integer)
                RowCount = value
            End Set
        End Property

        ''' <summary>Column width in twips.</summary>
        Public Property ColWidth(ByVal index As Integer) As Integer
            Get
                Return Columns(index).Width * TWIPS_PER_PIXEL
            End Get
            Set(ByVal value As Integer)
                Columns(index).Width = value \ TWIPS_PER_PIXEL
            End Set
        End Property

        Public Property ColAlignment(ByVal index As Integer) As MSFlexGridLib.AlignmentSettings
            Get
                If Columns(index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter Then
                    Return MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter
                End If
                Return MSFlexGridLib.AlignmentSettings.flexAlignGeneral
            End Get
            Set(ByVal value As MSFlexGridLib.AlignmentSettings)
                ' Any alignment but centre-centre becomes NotSet and reads back as general, unlike
                ' the ActiveX grid, which keeps its left and right settings.
                If value = MSFlexGridLib.AlignmentSettings.flexAlignCenterCenter Then
                    Columns(index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Else
                    Columns(index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.NotSet
                End If
            End Set
        End Property

        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                Dim value As Object = Item(col, row).Value
                If value Is Nothing Then Return ""
                Return value.ToString()
            End Get
            Set(ByVal value As String)
                Item(col, row).Value = value
            End Set
        End Property

        ''' <summary>Row and Col choose the cell that CellBackColor and CellForeColor act on.</summary>
        Public Property Row As Integer
            Get
                Return m_Row
            End Get
            Set(ByVal value As Integer)
                ' Stored unchecked, unlike the ActiveX grid, which rejects an invalid row; here a
                ' bad value fails only at the next cell colour access.
                m_Row = value
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return m_Col
            End Get
            Set(ByVal value As Integer)
                m_Col = value
            End Set
        End Property

        Public Property CellBackColor As Color
            Get
                Return Item(m_Col, m_Row).Style.BackColor
            End Get
            Set(ByVal value As Color)
                Item(m_Col, m_Row).Style.BackColor = value
            End Set
        End Property

        Public Property CellForeColor As Color
            Get
                Return Item(m_Col, m_Row).Style.ForeColor
            End Get
            Set(ByVal value As Color)
                Item(m_Col, m_Row).Style.ForeColor = value
            End Set
        End Property
    End Class
End Namespace
