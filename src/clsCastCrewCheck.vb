Imports System.IO

''' <summary>
''' Hands the chosen title's cast, crew and ID to the companion program CastCrewCheck, through the
''' folder CastCrewCheck under the user's temp folder.
''' </summary>
Public Class clsCastCrewCheck

    Private Const cProcessName As String = "CastCrewCheck"

    Public Shared Function CastCrewCheckStarted() As Boolean
        Return Process.GetProcessesByName(cProcessName).Length > 0
    End Function

    Public Shared Sub ExportCast(Actors As XElement, Title As String)
        Export("Cast.xml", New XElement("CastInformation", New XElement("Title", Title), Actors))
    End Sub

    Public Shared Sub ExportCrew(Credits As XElement, Title As String)
        Export("Crew.xml", New XElement("CrewInformation", New XElement("Title", Title), Credits))
    End Sub

    ''' <summary>
    ''' Writes the information into the hand-over folder, replacing the earlier file.
    ''' </summary>
    Private Shared Sub Export(FileName As String, Information As XElement)
        Try
            Information.Save(Path.Combine(GetFolder(), FileName))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub SendSelected(ID As String)
        Try
            File.WriteAllText(Path.Combine(GetFolder(), "Selected.txt"), ID)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the hand-over folder, creating it when it is missing.
    ''' </summary>
    Private Shared Function GetFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), cProcessName)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

End Class
