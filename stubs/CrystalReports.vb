' Stand-in for the report engine and viewer the program links against (its runtime is
' Windows-only). ReportDocument keeps the data set and the parameter values it is given;
' CrystalReportViewer shows them: the chart image of the first table, the parameters, and the
' rows of the listing table. Only the members the program calls are here.

Namespace CrystalDecisions.Shared

    ''' <summary>
    ''' The parameter values of a report, in the order they were set.
    ''' </summary>
    Public Class ParameterValues
        Inherits List(Of KeyValuePair(Of String, Object))
    End Class

End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        Private m_Data As DataSet
        Private ReadOnly m_Parameters As New CrystalDecisions.Shared.ParameterValues

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            m_Data = dataSet
        End Sub

        ''' <summary>
        ''' Setting a name again replaces its value in place.
        ''' </summary>
        Public Sub SetParameterValue(ByVal name As String, ByVal value As Object)
            Dim i As Integer = m_Parameters.FindIndex(Function(p) p.Key = name)
            If i >= 0 Then
                m_Parameters(i) = New KeyValuePair(Of String, Object)(name, value)
            Else
                m_Parameters.Add(New KeyValuePair(Of String, Object)(name, value))
            End If
        End Sub

        Public ReadOnly Property DataSource As DataSet
            Get
                Return m_Data
            End Get
        End Property

        Public ReadOnly Property ParameterValues As CrystalDecisions.Shared.ParameterValues
            Get
                Return m_Parameters
            End Get
        End Property

    End Class

End Namespace

Namespace CrystalDecisions.Windows.Forms

    ''' <summary>
    ''' Shows a ReportDocument: the image of the first table's first row on top, the parameters
    ''' beside it, and the second table as a grid below.
    ''' </summary>
    Public Class CrystalReportViewer
        Inherits UserControl

        Public ReadOnly Picture As New PictureBox
        Public ReadOnly Parameters As New ListBox
        Public ReadOnly Listing As New DataGridView

        Private m_Source As Object

        Public Property ActiveViewIndex As Integer
        Public Property SelectionFormula As String
        Public Property ViewTimeSelectionFormula As String

        Public Sub New()
            Picture.SizeMode = PictureBoxSizeMode.Zoom
            Picture.Dock = DockStyle.Fill
            Parameters.Dock = DockStyle.Right
            Parameters.Width = 300
            Dim top As New Panel With {.Dock = DockStyle.Top, .Height = 320}
            top.Controls.Add(Picture)
            top.Controls.Add(Parameters)
            Listing.Dock = DockStyle.Fill
            Listing.ReadOnly = True
            Listing.AllowUserToAddRows = False
            Controls.Add(Listing)
            Controls.Add(top)
        End Sub

        Public Property ReportSource As Object
            Get
                Return m_Source
            End Get
            Set(ByVal value As Object)
                m_Source = value
                Dim report As CrystalDecisions.CrystalReports.Engine.ReportDocument = TryCast(value, CrystalDecisions.CrystalReports.Engine.ReportDocument)
                Picture.Image = Nothing
                Parameters.Items.Clear()
                Listing.DataSource = Nothing
                If report Is Nothing Then Return
                For Each p As KeyValuePair(Of String, Object) In report.ParameterValues
                    Parameters.Items.Add(p.Key & ": " & Convert.ToString(p.Value, Globalization.CultureInfo.InvariantCulture))
                Next
                Dim data As DataSet = report.DataSource
                If data Is Nothing Then Return
                If data.Tables.Count > 0 AndAlso data.Tables(0).Rows.Count > 0 Then
                    Dim bytes As Byte() = TryCast(data.Tables(0).Rows(0)(0), Byte())
                    If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                        Picture.Image = Image.FromStream(New IO.MemoryStream(bytes))
                    End If
                End If
                If data.Tables.Count > 1 Then Listing.DataSource = data.Tables(1)
            End Set
        End Property

    End Class

End Namespace
