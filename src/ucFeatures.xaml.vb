' Fills a read-only checklist view of the selected profile's video formats, dimensions, color
' formats, dynamic range and disc features from the global g_SelectedProfile XML, one list control
' per group. Load runs each group's loader in turn; every loader clears its list, reads child
' elements of the profile and adds labelled rows. Each list's StatusChanged event is folded into
' one overall status for the control, which is raised only when it changes. The two format lists
' and the two feature lists also mirror each other's reset-all and verify-all actions.
Imports System.Windows.Controls

Partial Public Class ucFeatures : Inherits UserControl

    ''' <summary>
    ''' Carries the combined status of all nine lists, raised by Lists_StatusChanged only when that
    ''' combined value differs from the last one.
    ''' </summary>
    Public Event StatusChanged(sender As Object, Status As modCommon.eCheckStatus)
    ''' <summary>
    ''' Starts as Unverified, so a first combined result of Unverified raises no event.
    ''' </summary>
    Private m_Status As modCommon.eCheckStatus = modCommon.eCheckStatus.Unverified

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Each loader has its own Try/Catch, so a missing element in one group is reported and the
    ''' later groups still load.
    ''' </summary>
    Public Sub Load()
        LoadVideoFormats1()
        LoadVideoFormats2()
        LoadDimensions()
        LoadColorFormat()
        LoadDynamicRange()
        LoadFeatures1()
        LoadFeatures2()
        LoadOtherFeatures()
    End Sub


    Public Sub LoadVideoFormats1()
        Try
            ' Clearing first keeps rows from a previously selected profile from piling up when
            ' Load is called again.
            lstFormats1.Clear()

            Dim xeFormat As XElement = g_SelectedProfile.Element("Format")

            ' Element(...).Value throws when the element is absent; the catch reports it and the
            ' rest of this list is not added.
            lstFormats1.AddItem(Nothing, xeFormat.Element("FormatPanAndScan").Value, "Pan & Scan")
            lstFormats1.AddItem(Nothing, xeFormat.Element("FormatFullFrame").Value, "Full Frame")
            lstFormats1.AddItem(Nothing, xeFormat.Element("FormatLetterBox").Value, "WideScreen")

            ' The string compare is exact, so only the text "true" adds the 16x9 row here.
            If g_SelectedProfile.Element("MediaTypes").Element("DVD").Value = "true" Then
                lstFormats1.AddItem(Nothing, xeFormat.Element("Format16X9").Value, "16x9 Enhanced")
            End If
            xeFormat = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadVideoFormats2()
        Try
            lstFormats2.Clear()

            Dim xeFormat As XElement = g_SelectedProfile.Element("Format")

            ' Only the exact text "false" takes the n/a branch; any other value, including "true",
            ' shows the profile's video standard.
            If g_SelectedProfile.Element("MediaTypes").Element("DVD").Value = "false" Then
                lstFormats2.AddListItem("16x9 Enhanced", "n/a", True)
                lstFormats2.AddListItem("Video Standard", "n/a", True)
            Else
                lstFormats2.AddListItem("Video Standard", xeFormat.Element("FormatVideoStandard").Value)
            End If

            ' Aspect Ratio is added for every media type, after the one or two rows chosen above.
            lstFormats2.AddListItem("Aspect Ratio", xeFormat.Element("FormatAspectRatio").Value)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadDimensions()
        Try
            lstDimensions.Clear()

            Dim xeFormat As XElement = g_SelectedProfile.Element("Format").Element("Dimensions")

            lstDimensions.AddItem(Nothing, xeFormat.Element("Dim2D").Value, "2D")
            lstDimensions.AddItem(Nothing, xeFormat.Element("Dim3DAnaglyph").Value, "3D Anaglyph")
            lstDimensions.AddItem(Nothing, xeFormat.Element("Dim3DBluRay").Value, "Blu-ray 3D")
            xeFormat = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadColorFormat()
        Try
            lstColorFormat.Clear()

            Dim xeFormat As XElement = g_SelectedProfile.Element("Format").Element("ColorFormat")

            ' CBool on an XElement uses its explicit Boolean conversion, which parses the element
            ' text as an XML boolean, unlike the other lists that pass the raw Value string; a
            ' missing element makes the conversion throw.
            lstColorFormat.AddItem(Nothing, CBool(xeFormat.Element("ClrColor")), "Color")
            lstColorFormat.AddItem(Nothing, CBool(xeFormat.Element("ClrBlackAndWhite")), "Black & White")
            lstColorFormat.AddItem(Nothing, CBool(xeFormat.Element("ClrColorized")), "Colorized")
            lstColorFormat.AddItem(Nothing, CBool(xeFormat.Element("ClrMixed")), "Mixed")
            xeFormat = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadDynamicRange()
        Try
            lstDynamicRange.Clear()
            ' Both lists are cleared because only one of them is filled, depending on whether the
            ' profile has a DynamicRange element.
            lstDynamicRange2.Clear()

            Dim xeFormat As XElement = g_SelectedProfile.Element("Format").Element("DynamicRange")

            ' Profiles without DynamicRange get n/a rows in the second list, and the first list
            ' stays empty; otherwise the reverse.
            If xeFormat Is Nothing Then
                lstDynamicRange2.AddListItem("HDR10", "n/a", True)
                lstDynamicRange2.AddListItem("DolbyVision", "n/a", True)
            Else
                lstDynamicRange.AddItem(Nothing, xeFormat.Element("DRHDR10").Value, "HDR10")
                lstDynamicRange.AddItem(Nothing, xeFormat.Element("DRDolbyVision").Value, "DolbyVision")
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadFeatures1()
        Try
            lstFeatures1.Clear()

            Dim xeFeatures As XElement = g_SelectedProfile.Element("Features")

            ' The labels do not always match the element names, e.g. FeatureTrailer is shown as
            ' "Feature Trailers" and FeatureMakingOf as "Featurettes".
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureSceneAccess").Value, "Scene Access")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeaturePlayAll").Value, "Play All")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureTrailer").Value, "Feature Trailers")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureBonusTrailers").Value, "Bonus Trailers")
            ' Separators split the list into visual groups; they add no profile value.
            lstFeatures1.AddSeparator()
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureMakingOf").Value, "Featurettes")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureCommentary").Value, "Commentary")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureDeletedScenes").Value, "Deleted Scenes")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureInterviews").Value, "Interviews")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureOuttakes").Value, "Outtakes/Bloopers")
            lstFeatures1.AddSeparator()
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureStoryboardComparisons").Value, "Storyboard Comparison")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeaturePhotoGallery").Value, "Gallery")
            lstFeatures1.AddItem(Nothing, xeFeatures.Element("FeatureProductionNotes").Value, "Prod. Notes/Bios")
            xeFeatures = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadFeatures2()
        Try
            lstFeatures2.Clear()

            Dim xeFeatures As XElement = g_SelectedProfile.Element("Features")

            ' The second feature list continues the features of lstFeatures1, with separators
            ' between the disc content, certification and Blu-ray style groups.
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureDVDROMContent").Value, "DVD-ROM Content")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureGame").Value, "Interactive Games")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureMultiAngle").Value, "Multi-Angle")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureMusicVideos").Value, "Music Videos")
            lstFeatures2.AddSeparator()
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureTHXCertified").Value, "THX Certified")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureClosedCaptioned").Value, "Closed Captioned")
            lstFeatures2.AddSeparator()
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureDigitalCopy").Value, "Digital Copy")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeaturePIP").Value, "Picture-in-Picture")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureBDLive").Value, "BD-Live")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureDBOX").Value, "DBOX")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureCineChat").Value, "CineChat")
            lstFeatures2.AddItem(Nothing, xeFeatures.Element("FeatureMovieIQ").Value, "MovieIQ")
            xeFeatures = Nothing
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Public Sub LoadOtherFeatures()

        Try

            lstOtherFeatures.Clear()
            ' The free-text OtherFeatures value is shown as a single row.
            lstOtherFeatures.AddListItem("Other Features", g_SelectedProfile.Element("Features").Element("OtherFeatures").Value)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Every list's StatusChanged lands here, and the whole set is rescanned rather than using the
    ''' Status argument, so the result always reflects all nine lists.
    ''' </summary>
    Private Sub Lists_StatusChanged(sender As Object, Status As modCommon.eCheckStatus) Handles lstFormats1.StatusChanged, lstFormats2.StatusChanged, lstDimensions.StatusChanged, lstColorFormat.StatusChanged, lstDynamicRange.StatusChanged, lstDynamicRange2.StatusChanged, lstOtherFeatures.StatusChanged, lstFeatures1.StatusChanged, lstFeatures2.StatusChanged

        Try

            ' Starts at Verified and can only be lowered to Corrected or Unverified by the scan
            ' below.
            Dim eStatus As modCommon.eCheckStatus = modCommon.eCheckStatus.Verified

            ' Item is declared As Object, so Item.Status is late-bound; each list only needs a
            ' Status member. This array must list the same controls as the Handles clause above.
            For Each Item As Object In New Object() {lstColorFormat, lstDimensions, lstDynamicRange, lstDynamicRange2, lstFeatures1, lstFeatures2, lstFormats1, lstFormats2, lstOtherFeatures}
                ' Unverified wins outright and stops the scan; e.g. Verified, Corrected, then
                ' Unverified gives Unverified even though Corrected was seen first.
                If Item.Status = modCommon.eCheckStatus.Unverified Then
                    eStatus = modCommon.eCheckStatus.Unverified
                    Exit For
                ElseIf Item.Status = modCommon.eCheckStatus.Corrected Then
                    eStatus = modCommon.eCheckStatus.Corrected
                End If
            Next

            ' Comparing against m_Status suppresses repeat events when a list changes but the
            ' combined status does not.
            If eStatus <> m_Status Then
                m_Status = eStatus
                RaiseEvent StatusChanged(Me, m_Status)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Resetting all in the first feature list also resets the second, so the two lists act as one
    ''' group for this action.
    ''' </summary>
    Private Sub lstFeatures1_AllReset(sender As Object) Handles lstFeatures1.AllReset
        lstFeatures2.ResetAll()
    End Sub


    ''' <summary>
    ''' Verifying all in the first feature list carries over to the second.
    ''' </summary>
    Private Sub lstFeatures1_AllVerified(Sender As Object) Handles lstFeatures1.AllVerified
        lstFeatures2.VerifyAll()
    End Sub


    ''' <summary>
    ''' Resetting all in the second feature list also resets the first.
    ''' </summary>
    Private Sub lstFeatures2_AllReset(sender As Object) Handles lstFeatures2.AllReset
        lstFeatures1.ResetAll()
    End Sub


    Private Sub lstFeatures2_AllVerified(Sender As Object) Handles lstFeatures2.AllVerified
        lstFeatures1.VerifyAll()
    End Sub


    ''' <summary>
    ''' The two format lists are paired the same way as the feature lists: a reset-all in one resets
    ''' the other.
    ''' </summary>
    Private Sub lstFormats1_AllReset(sender As Object) Handles lstFormats1.AllReset
        lstFormats2.ResetAll()
    End Sub


    Private Sub lstFormats1_AllVerified(Sender As Object) Handles lstFormats1.AllVerified
        lstFormats2.VerifyAll()
    End Sub


    Private Sub lstFormats2_AllReset(sender As Object) Handles lstFormats2.AllReset
        lstFormats1.ResetAll()
    End Sub


    ''' <summary>
    ''' A verify-all in the second format list verifies the first as well; the other lists have no
    ''' such pairing.
    ''' </summary>
    Private Sub lstFormats2_AllVerified(sender As Object) Handles lstFormats2.AllVerified
        lstFormats1.VerifyAll()
    End Sub


End Class
