' Plain stand-in for the report engine DataDynamics ActiveReports (not the product): it holds only
' what SK5022 calls. LoadLayout reads the simple XML layout (.rpx) embedded in the program; Run
' fetches the records, closes and opens the groups, binds every control to its field, raises the
' sections' Format events and pages the result into Document (SectionDocument.vb).
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml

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
        ''' <summary>The pages Run made.</summary>
        Public ReadOnly Document As New SectionDocument

        ''' <summary>
        ''' Reads the layout resource: the root's page attributes, then each Section with its Label,
        ''' TextBox and Line children in their order. Every attribute sets the public field of the
        ''' same name.
        ''' </summary>
        Public Sub LoadLayout(ByVal typ As Type, ByVal resourceName As String)
            Dim xmlLayout As New XmlDocument
            Using stm As Stream = typ.Assembly.GetManifestResourceStream(resourceName)
                xmlLayout.Load(stm)
            End Using
            subSetFields(Document, xmlLayout.DocumentElement)
            For Each xmlSec As XmlElement In xmlLayout.DocumentElement.SelectNodes("Section")
                Dim sec As Section = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xmlSec.GetAttribute("Type"))), Section)
                subSetFields(sec, xmlSec)
                For Each xmlCtl As XmlElement In xmlSec.SelectNodes("*")
                    Dim ctl As ARControl = CType(Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xmlCtl.Name)), ARControl)
                    subSetFields(ctl, xmlCtl)
                    sec.Controls.Add(ctl)
                Next
                Sections.Add(sec)
            Next
        End Sub

        Private Shared Sub subSetFields(ByVal obj As Object, ByVal xmlElm As XmlElement)
            For Each xmlAtt As XmlAttribute In xmlElm.Attributes
                Dim fld As FieldInfo = obj.GetType.GetField(xmlAtt.Name)
                If fld IsNot Nothing Then
                    fld.SetValue(obj, Convert.ChangeType(xmlAtt.Value, fld.FieldType, CultureInfo.InvariantCulture))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs the report: DataInitialize, then FetchData until EOF. For each record the groups whose
        ''' key changed are closed (footers, inner first, showing the ended group's values and sums),
        ''' the new groups are opened (headers), then the detail prints.
        ''' </summary>
        Public Sub Run()
            Dim lstHead As New List(Of GroupHeader)
            Dim lstFoot As New List(Of GroupFooter)
            For Each sec As Section In Sections
                If TypeOf sec Is GroupHeader Then lstHead.Add(CType(sec, GroupHeader))
                If TypeOf sec Is GroupFooter Then lstFoot.Insert(0, CType(sec, GroupFooter))
            Next
            Dim intN As Integer = lstHead.Count
            Dim strKey(intN) As String
            Dim dicSum(intN) As Dictionary(Of String, Decimal)
            Dim dicLast As Dictionary(Of String, Object) = Nothing

            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Document.subStart(fncBand(Sections("PageHeader"), fncValues(), Nothing), fncBand(Sections("PageFooter"), fncValues(), Nothing))
            Document.subAdd(fncBand(Sections("ReportHeader"), fncValues(), Nothing), False, False)
            Do
                Dim eArgs As New FetchEventArgs
                RaiseEvent FetchData(Me, eArgs)
                ' intC: the outermost group whose key changed (intN: none, 0 at EOF).
                Dim intC As Integer = intN
                If eArgs.EOF Then
                    intC = 0
                Else
                    For intK As Integer = 0 To intN - 1
                        If dicLast Is Nothing OrElse fncKey(lstHead(intK)) <> strKey(intK) Then
                            intC = intK
                            Exit For
                        End If
                    Next
                End If
                If dicLast IsNot Nothing Then
                    For intK As Integer = intN - 1 To intC Step -1
                        Document.subAdd(fncBand(lstFoot(intK), dicLast, dicSum(intK)), False, False)
                    Next
                End If
                If eArgs.EOF Then Exit Do

                Dim dicVal As Dictionary(Of String, Object) = fncValues()
                For intK As Integer = intC To intN - 1
                    strKey(intK) = fncKey(lstHead(intK))
                    dicSum(intK) = New Dictionary(Of String, Decimal)
                    Document.subAdd(fncBand(lstHead(intK), dicVal, Nothing), lstHead(intK).NewPage = "Before", lstHead(intK).RepeatOnPage)
                Next
                For intK As Integer = 0 To intN - 1
                    subAddSums(lstFoot(intK), dicVal, dicSum(intK))
                Next
                Document.subAdd(fncBand(Sections("Detail"), dicVal, Nothing), False, False)
                dicLast = dicVal
            Loop
            Document.subAdd(fncBand(Sections("ReportFooter"), fncValues(), Nothing), False, False)
            Document.subFinish()
        End Sub

        Private Function fncKey(ByVal sec As GroupHeader) As String
            Return CStr(Fields(sec.DataField).Value)
        End Function

        Private Function fncValues() As Dictionary(Of String, Object)
            Dim dic As New Dictionary(Of String, Object)
            For Each fld As Field In Fields
                dic(fld.Name) = fld.Value
            Next
            Return dic
        End Function

        Private Shared Sub subAddSums(ByVal sec As Section, ByVal dicVal As Dictionary(Of String, Object), ByVal dicSum As Dictionary(Of String, Decimal))
            Dim decV As Decimal
            For Each ctl As ARControl In sec.Controls
                If ctl.SummaryType = "SubTotal" Then
                    Decimal.TryParse(CStr(dicVal(ctl.DataField)), NumberStyles.Any, CultureInfo.CurrentCulture, decV)
                    If Not dicSum.ContainsKey(ctl.DataField) Then dicSum(ctl.DataField) = 0
                    dicSum(ctl.DataField) += decV
                End If
            Next
        End Sub

        ''' <summary>
        ''' Binds the section's controls (field value, or the group's sum), raises its Format event
        ''' and returns what it prints; Nothing when the section is hidden.
        ''' </summary>
        Private Function fncBand(ByVal sec As Section, ByVal dicVal As Dictionary(Of String, Object), ByVal dicSum As Dictionary(Of String, Decimal)) As Band
            If Not sec.Visible Then Return Nothing
            For Each ctl As ARControl In sec.Controls
                If ctl.SummaryType = "SubTotal" Then
                    ctl.Text = Format(If(dicSum.ContainsKey(ctl.DataField), dicSum(ctl.DataField), 0D), ctl.OutputFormat)
                ElseIf ctl.DataField <> "" AndAlso dicVal.ContainsKey(ctl.DataField) Then
                    ctl.Text = Convert.ToString(dicVal(ctl.DataField))
                End If
            Next
            sec.subRaiseFormat()
            If Not sec.Visible Then Return Nothing
            Return New Band(sec, Document.PageWidth - Document.MarginLeft - Document.MarginRight)
        End Function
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

    ''' <summary>
    ''' A control of a section; positions in inches from the section's top left. DataField binds it,
    ''' SummaryType "SubTotal" (sum over the footer's group, OutputFormat), "PageNumber" or
    ''' "PageCount" fills it when the pages are made.
    ''' </summary>
    Public MustInherit Class ARControl
        Public Name As String
        Public Visible As Boolean = True
        Public Text As String = ""
        Public Left, Top, Width, Height As Single
        Public DataField As String = ""
        Public SummaryType As String = ""
        Public OutputFormat As String = ""
        Public FontSize As Single = 9
        Public Bold As Boolean
        Public Alignment As String = "Left"
    End Class

    Public Class Label
        Inherits ARControl
    End Class

    Public Class TextBox
        Inherits ARControl
    End Class

    Public Class Line
        Inherits ARControl
        Public X1, Y1, X2, Y2 As Single
    End Class

    Public Class Section
        Public Name As String
        Public Height As Single
        Public Visible As Boolean = True
        Public BackColor As Color
        Public ReadOnly Controls As New List(Of ARControl)
        Friend mlstBookmark As New List(Of String)
        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Public Sub AddBookmark(ByVal text As String)
            mlstBookmark.Add(text)
        End Sub
        Friend Sub subRaiseFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ReportHeader
        Inherits Section
    End Class
    Public Class PageHeader
        Inherits Section
    End Class
    ''' <summary>DataField is the group key; NewPage "Before" starts each group on a new page;
    ''' RepeatOnPage prints the header again at the top of every page of its group.</summary>
    Public Class GroupHeader
        Inherits Section
        Public DataField As String = ""
        Public NewPage As String = ""
        Public RepeatOnPage As Boolean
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
