' Fills the disc list from the Discs element of the selected profile, one row per disc, and passes
' the list's status on through its own StatusChanged event.
Imports System.Windows

Public Class ucDiscs
    Public Event StatusChanged(ByVal sender As Object, ByVal Status As eCheckStatus)

    Public Sub New()
        InitializeComponent()

    End Sub

    Public ReadOnly Property Status() As Object
        Get
            Return lstDiscs.Status
        End Get
    End Property

    Public Sub Load()

        Call LoadDiscs()
    End Sub

    Private Sub LoadDiscs()
        Dim xeDiscs As XElement
        Dim strDiscText As String
        Dim strLayers As String
        Dim intCount As Integer

        Try
            lstDiscs.Clear()
            ' If the profile has no Discs element, Elements() fails on Nothing and the handler
            ' shows the error, which leaves the list empty.
            xeDiscs = g_SelectedProfile.Element("Discs")

            intCount = 0
            For Each xeDisc As XElement In xeDiscs.Elements()
                intCount += 1
                ' A side is listed only when its description exists and is not empty. A missing
                ' element converts to Nothing, and VB treats that as equal to String.Empty.
                strDiscText = String.Empty

                'DISC INFO
                'A: Avita 30 Plus SL 11P502320200A 47719A
                If Not xeDisc.Element("DescriptionSideA") = String.Empty Then
                    strLayers = "SL"
                    ' The layer text is ML only when the flag's text is exactly true. Any other
                    ' value, or a missing flag, gives SL.
                    If xeDisc.Element("DualLayeredSideA") = "true" Then
                        strLayers = "ML"
                    End If
                    Dim strProductTitleSideA As String = xeDisc.Element("DescriptionSideA").Value
                    Dim strDiscIDSideA As String = xeDisc.Element("DiscIDSideA").Value
                    ' For disc 2 with only side A, described as X, single-layered, with ID 123,
                    ' the row reads Disc 2: A: X SL 123 followed by two spaces.
                    strDiscText = String.Format("A: {0} {1} {2}  ", strProductTitleSideA, strLayers, strDiscIDSideA)
                End If
                If Not xeDisc.Element("DescriptionSideB") = String.Empty Then
                    strLayers = "SL"
                    If xeDisc.Element("DualLayeredSideB") = "true" Then
                        strLayers = "ML"
                    End If
                    Dim strProductTitleSideB As String = xeDisc.Element("DescriptionSideB").Value
                    Dim strDiscIDSideB As String = xeDisc.Element("DiscIDSideB").Value
                    strDiscText &= String.Format("B: {0} {1} {2}", strProductTitleSideB, strLayers, strDiscIDSideB)
                End If

                lstDiscs.AddListItem("", String.Format("Disc {0}: {1}", intCount, strDiscText))

            Next

            ' An empty row is added when the profile lists no discs.
            If lstDiscs.Count = 0 Then
                lstDiscs.AddListItem("", "")
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub lstDiscs_StatusChanged(ByVal Sender As Object, ByVal Status As eCheckStatus) Handles lstDiscs.StatusChanged
        ' The list's own Status is passed on, not the argument this handler receives.
        RaiseEvent StatusChanged(Me, lstDiscs.Status)
    End Sub

End Class
