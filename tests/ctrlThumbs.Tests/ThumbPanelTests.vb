' Mono's WinForms and libgdiplus corrupt the heap (in their pango text measuring) when controls are
' made on two threads at once, so xunit must not run the test classes on parallel threads.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ThumbPanelTests

    Private Shared Function ThumbPositions(panel As ctrlThumbs.ThumbPanel) As List(Of Point)
        Dim result As New List(Of Point)
        For Each ctl As Control In panel.Controls(0).Controls
            If TypeOf ctl Is Panel Then result.Add(ctl.Location)
        Next
        Return result
    End Function

    <Fact>
    Public Sub LayoutNoneFlowsAcrossTheWidthAndWraps()
        Using panel As New ctrlThumbs.ThumbPanel(), img As New Bitmap(40, 30)
            panel.Size = New Size(200, 400)
            panel.LayoutMode = ctrlThumbs.ThumbPanel.LayoutModeEnum.None
            panel.ThumbsPerRow = 2
            For i As Integer = 0 To 3
                panel.AddImage(img, "pic" & i, "tag" & i)
            Next
            Dim pos As List(Of Point) = ThumbPositions(panel)
            ' Three 50-pixel thumbs with 10-pixel gaps fit in 200; None ignores ThumbsPerRow.
            Assert.Equal(New Point(10, 10), pos(0))
            Assert.Equal(New Point(70, 10), pos(1))
            Assert.Equal(New Point(130, 10), pos(2))
            Assert.Equal(10, pos(3).X)
            Assert.True(pos(3).Y > 10 + 50)
        End Using
    End Sub

End Class
