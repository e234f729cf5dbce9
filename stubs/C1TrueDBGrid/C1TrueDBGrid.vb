' Stand-in for ComponentOne's C1TrueDBGrid control (commercial, served by no registry): a plain
' Windows Forms DataGridView that shows the bound rows, with only the members that Form1 uses.
Imports System.Drawing.Printing

Public Class C1TrueDBGrid
    Inherits DataGridView

    Private boundMember As String = ""

    Public Property GroupByCaption As String
    Public Property PropBag As String
    Public ReadOnly Property Images As New List(Of Image)
    Public ReadOnly Property PreviewInfo As New GridPreviewInfo
    Public ReadOnly Property PrintInfo As New GridPrintInfo

    ' C1's grid takes a DataMember that names the DataTable it is bound to; a DataGridView would look for a child list.
    Public Shadows Property DataMember As String
        Get
            Return boundMember
        End Get
        Set(value As String)
            boundMember = value
            Dim table As DataTable = TryCast(DataSource, DataTable)
            MyBase.DataMember = If(table IsNot Nothing AndAlso table.TableName = value, "", value)
        End Set
    End Property
End Class

Public Class GridPreviewInfo
    Public Property Location As Point
    Public Property Size As Size
    Public Property ZoomFactor As Double
End Class

Public Class GridPrintInfo
    Public Property PageSettings As PageSettings
End Class
