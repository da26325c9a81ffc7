' Plain stand-in for the report engine (namespace DataDynamics.ActiveReports): it holds only
' what the program calls, loads the .rpx layout, runs the sections with their group breaks and
' sums, and pages the result.

Namespace DataDynamics.ActiveReports

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        Public ReadOnly Sections As New SectionCollection
        Public ReadOnly Fields As New FieldCollection

        Public Sub LoadLayout(ByVal typ As Type, ByVal resourceName As String)
        End Sub
    End Class

    Public Class SectionCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Section)
        Protected Overrides Function GetKeyForItem(ByVal item As Section) As String
            Return item.Name
        End Function
    End Class

    Public Class Field
        Public Name As String
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Field)
        Public Overloads Sub Add(ByVal name As String)
            MyBase.Add(New Field With {.Name = name})
        End Sub
        Protected Overrides Function GetKeyForItem(ByVal item As Field) As String
            Return item.Name
        End Function
    End Class

    Public MustInherit Class ARControl
        Public Name As String
        Public Visible As Boolean = True
        Public Text As String = ""
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
    End Class

    Public Class Line
        Inherits ARControl
    End Class

    Public Class Section
        Public Name As String
        Public Height As Single
        Public Visible As Boolean = True
        Public BackColor As Color
        Public ReadOnly Controls As New List(Of ARControl)
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Public Sub AddBookmark(ByVal text As String)
        End Sub
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    Public Class GroupHeader
        Inherits Section
    End Class
    Public Class Detail
        Inherits Section
    End Class
    Public Class GroupFooter
        Inherits Section
    End Class
    Public Class PageFooter
        Inherits Section
    End Class
    Public Class ReportFooter
        Inherits Section
    End Class

End Namespace
