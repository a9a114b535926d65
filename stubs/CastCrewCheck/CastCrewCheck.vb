' Stand-in for CastCrewCheck, the companion program that DvdpVerify hands the chosen title's cast,
' crew and ID to; the real program is not available here. It watches the hand-over folder
' (CastCrewCheck under the temp folder) and prints what arrives.
' Start: CastCrewCheck.exe   (on Linux: mono CastCrewCheck.exe)
Imports System.IO
Imports System.Threading

Module modCastCrewCheck

    Private m_Folder As String = Path.Combine(Path.GetTempPath(), "CastCrewCheck")
    Private m_Seen As New Dictionary(Of String, Date)

    Sub Main()
        Directory.CreateDirectory(m_Folder)
        Console.WriteLine("CastCrewCheck stand-in watching {0}", m_Folder)
        Do
            ShowIfNew("Selected.txt", Function(fileName) String.Format("Selected: {0}", File.ReadAllText(fileName)))
            ShowIfNew("Cast.xml", Function(fileName) Describe(fileName, "Actor"))
            ShowIfNew("Crew.xml", Function(fileName) Describe(fileName, "Credit"))
            Thread.Sleep(500)
        Loop
    End Sub

    ''' <summary>
    ''' Prints the file's content when it was written since it was last shown. A file that is still
    ''' being written fails to read and is read again on the next round.
    ''' </summary>
    Private Sub ShowIfNew(Name As String, Read As Func(Of String, String))
        Dim fileName As String = Path.Combine(m_Folder, Name)
        If Not File.Exists(fileName) Then Return
        Dim written As Date = File.GetLastWriteTimeUtc(fileName)
        If m_Seen.ContainsKey(Name) AndAlso m_Seen(Name) = written Then Return
        Try
            Console.WriteLine(Read(fileName))
            m_Seen(Name) = written
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is Xml.XmlException
        End Try
    End Sub

    ''' <summary>
    ''' E.g. "CastInformation: The Long Harbour, 3 Actor entries".
    ''' </summary>
    Private Function Describe(FileName As String, Entry As String) As String
        Dim info As XElement = XElement.Load(FileName)
        Return String.Format("{0}: {1}, {2} {3} entries", info.Name, info.Element("Title").Value, info.Descendants(Entry).Count(), Entry)
    End Function

End Module
