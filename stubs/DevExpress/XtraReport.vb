' Stand-in for the DevExpress XtraReports report classes, which no registry here serves: only the
' members that this project's code and report designs call. It holds a report's bands, controls,
' bindings and parameters; ReportViewer draws them.
Namespace UI

    Public Class XtraReport
        Public ReadOnly Property Bands As New List(Of Band)
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Parameters As New ParameterCollection
    End Class

    Public Class XRControl
        Public Property Text As String = ""
        Public ReadOnly Property DataBindings As New XRBindingCollection
        Public ReadOnly Property Controls As New List(Of XRControl)
    End Class

    Public Class Band
        Inherits XRControl
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    Public Class XRSubreport
        Inherits XRControl
        Public Property ReportSource As XtraReport
    End Class

    ''' <summary>
    ''' Binds a property of a control to a column: DataMember reads "Table.Column".
    ''' </summary>
    Public Class XRBinding
        Public ReadOnly Property PropertyName As String
        Public ReadOnly Property DataMember As String

        Public Sub New(propertyName As String, dataMember As String)
            Me.PropertyName = propertyName
            Me.DataMember = dataMember
        End Sub
    End Class

    Public Class XRBindingCollection
        Inherits List(Of XRBinding)

        Public Overloads Function Add(propertyName As String, dataSource As Object, dataMember As String) As XRBinding
            Dim binding As New XRBinding(propertyName, dataMember)
            Add(binding)
            Return binding
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class ParameterCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Parameter)

        Protected Overrides Function GetKeyForItem(item As Parameter) As String
            Return item.Name
        End Function
    End Class

End Namespace
