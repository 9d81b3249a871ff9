' Stand-in for GrapeCity ActiveReports (SectionReportModel): the sections of a report and the
' text controls placed on them. Sizes and positions are in inches, as in the real designer.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports.Document.Section

Namespace GrapeCity.ActiveReports.SectionReportModel

    Public MustInherit Class Section
        Private mlstControls As New List(Of ARControl)

        ''' <summary>
        ''' Sections are stacked by this Height alone, whatever controls lie below it, whereas
        ''' ActiveReports grows a section whose CanGrow is set so that its controls fit.
        ''' </summary>
        Public Property Height As Single

        Public ReadOnly Property Controls As List(Of ARControl)
            Get
                Return mlstControls
            End Get
        End Property

        ' 固定文字を置く
        Public Function AddLabel(ByVal strText As String, ByVal sngLeft As Single, ByVal sngTop As Single, ByVal sngWidth As Single,
                                 Optional ByVal enmAlignment As TextAlignment = TextAlignment.Left) As Label
            Dim objLabel As New Label
            With objLabel
                .Text = strText
                .Left = sngLeft
                .Top = sngTop
                .Width = sngWidth
                .Alignment = enmAlignment
            End With
            mlstControls.Add(objLabel)
            Return objLabel
        End Function

        ' データ項目を置く
        Public Function AddField(ByVal strDataField As String, ByVal sngLeft As Single, ByVal sngTop As Single, ByVal sngWidth As Single,
                                 Optional ByVal enmAlignment As TextAlignment = TextAlignment.Left,
                                 Optional ByVal strOutputFormat As String = "") As TextBox
            Dim objText As New TextBox
            With objText
                .DataField = strDataField
                .Left = sngLeft
                .Top = sngTop
                .Width = sngWidth
                .Alignment = enmAlignment
                .OutputFormat = strOutputFormat
            End With
            mlstControls.Add(objText)
            Return objText
        End Function

        ' セクションの位置 (sngLeft, sngTop) にコントロールの文字をページへ置く
        Friend Sub subPutItems(ByVal objPage As Page, ByVal sngLeft As Single, ByVal sngTop As Single, ByVal drvRow As DataRowView)
            Dim strText As String
            For Each objControl As ARControl In mlstControls
                strText = objControl.fncGetText(drvRow)
                If strText <> "" Then
                    objPage.Items.Add(New PageItem(sngLeft + objControl.Left, sngTop + objControl.Top,
                                                   objControl.Width, objControl.Height, strText, objControl.Font, objControl.Alignment))
                End If
            Next
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public MustInherit Class ARControl
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single = 0.2!
        Public Property Font As Font = New Font("ＭＳ ゴシック", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(128, Byte))
        Public Property Alignment As TextAlignment = TextAlignment.Left

        Friend MustOverride Function fncGetText(ByVal drvRow As DataRowView) As String
    End Class

    Public Class Label
        Inherits ARControl

        Public Property Text As String = ""

        Friend Overrides Function fncGetText(ByVal drvRow As DataRowView) As String
            Return Me.Text
        End Function
    End Class

    Public Class TextBox
        Inherits ARControl

        Public Property Text As String = ""
        Public Property DataField As String = ""
        Public Property OutputFormat As String = ""

        Friend Overrides Function fncGetText(ByVal drvRow As DataRowView) As String
            Dim objValue As Object
            If Me.DataField = "" Then Return Me.Text
            If drvRow Is Nothing Then Return ""
            ' DataField is read only as a column name. An ActiveReports expression such as "=A+B"
            ' is not evaluated here, and the DataRowView lookup throws ArgumentException for it.
            objValue = drvRow(Me.DataField)
            If IsDBNull(objValue) Then Return ""
            If Me.OutputFormat <> "" Then Return Format(objValue, Me.OutputFormat)
            Return CStr(objValue)
        End Function
    End Class

End Namespace
