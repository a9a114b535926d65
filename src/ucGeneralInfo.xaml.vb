''' <summary>
''' Shows the general details of the selected profile (g_SelectedProfile, read as XML elements) in a
''' set of checkable lists, and combines their check states into one status for the owner. Load
''' fills the lists. Each loader clears its own list first, so calling Load again replaces the rows.
''' When any list reports a change, the states of all nine lists are folded into one value and
''' raised as StatusChanged. Resetting or verifying everything in the title, country or
''' production-year list does the same in the other two.
''' </summary>
Public Class ucGeneralInfo

    Public Event StatusChanged(ByVal sender As Object, ByVal Status As modCommon.eCheckStatus)

    ''' <summary>
    ''' Holds the last combined status. It stays Unverified until some list first raises
    ''' StatusChanged.
    ''' </summary>
    Private m_Status As modCommon.eCheckStatus = eCheckStatus.Unverified

    ''' <summary>
    ''' Every loader except LoadMediaType catches and reports its own errors, so a failing section
    ''' does not stop the later ones. An exception in LoadMediaType, which has no handler, leaves
    ''' Load before any other section is filled.
    ''' </summary>
    Public Sub Load()
        LoadMediaType()
        LoadBasic1()
        LoadBasic2()
        LoadRelease()
        LoadRating()
        LoadGenres()
        LoadStudios()
        LoadMediaCompanies()
    End Sub


    Private Sub LoadMediaCompanies()
        Try
            lstMediaCompanies.Clear()
            Dim elements = g_SelectedProfile.Element("MediaCompanies")
            ' Each child of MediaCompanies becomes one row under the same label.
            For Each element In elements.Elements()
                lstMediaCompanies.AddListItem("Media Company", element.Value)
            Next

            ' With no companies, one blank row is added, so the list always has at least one row
            ' with this label.
            If lstMediaCompanies.Count = 0 Then
                lstMediaCompanies.AddListItem("Media Company", "")
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadStudios()
        Try
            lstStudios.Clear()
            Dim elements = g_SelectedProfile.Element("Studios")
            For Each element In elements.Elements
                lstStudios.AddListItem("Studio", element.Value)
            Next

            ' Same fallback as for media companies: a blank Studio row when the profile lists
            ' none.
            If lstStudios.Count = 0 Then
                lstStudios.AddListItem("Studio", "")
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadGenres()
        Try
            lstGenres.Clear()

            Dim elements = g_SelectedProfile.Element("Genres")
            For Each element In elements.Elements
                lstGenres.AddListItem("Genre", element.Value)
            Next

            ' A blank Genre row is added when the Genres element has no children.
            If lstGenres.Count = 0 Then
                lstGenres.AddListItem("Genre", "")
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadRating()
        Try
            lstRating.Clear()
            With g_SelectedProfile
                ' RatingSystem and Rating must exist. A missing one throws on .Value, the handler
                ' reports it, and the remaining rating rows are not added.
                lstRating.AddListItem("Rating System", .Element("RatingSystem").Value)
                lstRating.AddListItem("Rating", .Element("Rating").Value)
                ' RatingDetails is optional and falls back to a blank row.
                If Not .Element("RatingDetails") Is Nothing Then
                    lstRating.AddListItem("Rating Details", .Element("RatingDetails").Value)
                Else
                    lstRating.AddListItem("Rating Details", "")
                End If

            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadRelease()
        Try
            lstReleaseInfo.Clear()
            With g_SelectedProfile
                Dim strSlipCover As String = String.Empty
                ' The suffix is added only when CaseSlipCover exists and its text is exactly
                ' "true". For example, CaseType "Keep Case" with a slip cover shows "Keep Case
                ' with Slip Cover".
                If Not .Element("CaseSlipCover") Is Nothing Then
                    If .Element("CaseSlipCover").Value = "true" Then
                        strSlipCover = " with Slip Cover"
                    End If
                End If
                lstReleaseInfo.AddListItem("Run Time", .Element("RunningTime").Value)
                ' Released goes through ValueOrEmpty, unlike the other release rows, which read
                ' .Value directly.
                lstReleaseInfo.AddListItem("DVD Release", ValueOrEmpty(.Element("Released")))
                lstReleaseInfo.AddListItem("CaseType", $"{.Element("CaseType").Value}{strSlipCover}")
                ' SRP shows the element's FormattedValue attribute, not its text.
                lstReleaseInfo.AddListItem("SRP", .Element("SRP").Attribute("FormattedValue").Value)

            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadBasic2()
        Try
            lstProductionDate.Clear()
            lstBasicInfo2.Clear()
            With g_SelectedProfile
                lstProductionDate.AddListItem("Production Year", .Element("ProductionYear").Value)
                ' Up to three countries are listed under the same label, and empty ones are
                ' skipped. If all three are empty, a single blank row is added below.
                If .Element("CountryOfOrigin") <> String.Empty Then
                    lstBasicInfo2.AddListItem("Country of Origin", .Element("CountryOfOrigin").Value)
                End If
                If .Element("CountryOfOrigin2") <> String.Empty Then
                    lstBasicInfo2.AddListItem("Country of Origin", .Element("CountryOfOrigin2").Value)
                End If
                If .Element("CountryOfOrigin3") <> String.Empty Then
                    lstBasicInfo2.AddListItem("Country of Origin", .Element("CountryOfOrigin3").Value)
                End If
                If lstBasicInfo2.Count = 0 Then
                    lstBasicInfo2.AddListItem("Country of Origin", "")
                End If
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub LoadBasic1()
        Try
            lstBasicInfo1.Clear()
            With g_SelectedProfile
                Dim regions As New List(Of String)
                Dim eleRegions As XElement
                eleRegions = g_SelectedProfile.Element("Regions")
                ' Region children are joined with ", ", so children 1 and 4 give "1, 4". A Regions
                ' element with no children shows "All".
                If eleRegions.Elements.Count > 0 Then
                    For Each childElement In eleRegions.Elements()
                        regions.Add(childElement.Value)
                    Next
                Else
                    regions.Add("All")
                End If
                lstBasicInfo1.AddListItem("Title", .Element("Title").Value)
                ' The Edition row is read from the DistTrait element.
                lstBasicInfo1.AddListItem("Edition", .Element("DistTrait").Value)
                lstBasicInfo1.AddListItem("Sort Title", .Element("SortTitle").Value)
                lstBasicInfo1.AddListItem("Original Title", .Element("OriginalTitle").Value)
                lstBasicInfo1.AddListItem("Regions", String.Join(", ", regions.ToArray))
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub



    Private Sub LoadMediaType()
        lstMediaTypes.Clear()
        With g_SelectedProfile.Element("MediaTypes")
            ' Each media type becomes a checkable item whose checked state is the element text
            ' converted with CBool.
            lstMediaTypes.AddItem(Nothing, CBool(.Element("DVD").Value), "DVD")
            lstMediaTypes.AddItem(Nothing, CBool(.Element("BluRay").Value), "Blu-ray")
            lstMediaTypes.AddItem(Nothing, CBool(.Element("UltraHD").Value), "UltraHD")
            lstMediaTypes.AddItem(Nothing, CBool(.Element("HDDVD").Value), "HDDVD")
        End With

    End Sub


    Private Sub Lists_StatusChanged(ByVal Sender As Object, ByVal Status As modCommon.eCheckStatus) Handles lstMediaTypes.StatusChanged, lstBasicInfo1.StatusChanged, lstProductionDate.StatusChanged, lstBasicInfo2.StatusChanged, lstReleaseInfo.StatusChanged, lstRating.StatusChanged, lstGenres.StatusChanged, lstStudios.StatusChanged, lstMediaCompanies.StatusChanged
        Try
            ' The lists are held as Object, so each Status is read through late binding.
            Dim lists As Object() = {lstBasicInfo1, lstBasicInfo2, lstGenres, lstMediaCompanies, lstProductionDate, lstRating, lstReleaseInfo, lstStudios, lstMediaTypes}
            ' Unverified in any list wins and ends the scan. Otherwise any Corrected gives
            ' Corrected, and only all Verified gives Verified. For example, Verified, Corrected,
            ' Verified gives Corrected, while Corrected, Unverified gives Unverified.
            m_Status = eCheckStatus.Verified
            For Each l In lists
                If l.Status = eCheckStatus.Unverified Then
                    m_Status = eCheckStatus.Unverified
                    Exit For
                ElseIf l.Status = eCheckStatus.Corrected Then
                    m_Status = eCheckStatus.Corrected
                End If
            Next

            RaiseEvent StatusChanged(Me, m_Status)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The title, country and production-year lists act as one group: resetting all of any one of
    ''' them resets the other two.
    ''' </summary>
    Private Sub lstBasicInfo1_AllReset(sender As Object) Handles lstBasicInfo1.AllReset
        lstBasicInfo2.ResetAll()
        lstProductionDate.ResetAll()
    End Sub

    ''' <summary>
    ''' Verifying all of any list in the title, country and production-year group verifies the other
    ''' two as well.
    ''' </summary>
    Private Sub lstBasicInfo1_AllVerified(sender As Object) Handles lstBasicInfo1.AllVerified
        lstBasicInfo2.VerifyAll()
        lstProductionDate.VerifyAll()
    End Sub

    Private Sub lstBasicInfo2_AllReset(sender As Object) Handles lstBasicInfo2.AllReset
        lstBasicInfo1.ResetAll()
        lstProductionDate.ResetAll()
    End Sub

    Private Sub lstBasicInfo2_AllVerified(sender As Object) Handles lstBasicInfo2.AllVerified
        lstBasicInfo1.VerifyAll()
        lstProductionDate.VerifyAll()
    End Sub

    Private Sub lstProductionDate_AllReset(sender As Object) Handles lstProductionDate.AllReset
        lstBasicInfo1.ResetAll()
        lstBasicInfo2.ResetAll()
    End Sub

    Private Sub lstProductionDate_AllVerified(sender As Object) Handles lstProductionDate.AllVerified
        lstBasicInfo1.VerifyAll()
        lstBasicInfo2.VerifyAll()
    End Sub
End Class
