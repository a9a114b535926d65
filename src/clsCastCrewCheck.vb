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
        Try
            Dim cast As New XElement("CastInformation", New XElement("Title", Title), Actors)
            cast.Save(Path.Combine(GetFolder(), "Cast.xml"))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub ExportCrew(Credits As XElement, Title As String)
        Try
            Dim crew As New XElement("CrewInformation", New XElement("Title", Title), Credits)
            crew.Save(Path.Combine(GetFolder(), "Crew.xml"))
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
