Imports System.IO
Imports System.Xml

Public Class FileXmlDocument

  Private m_files As IDictionary(Of String, String)
  Public Delegate Sub CountUpdate(ByVal at As Integer, ByVal count As Integer)
  Public Delegate Sub FileAction(ByVal name As String, ByVal data As String)

  Public Sub New()
    m_files = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
  End Sub
  Public Sub New(ByVal vVersion As Long)
    Me.New()
    Version = vVersion
  End Sub

  Public Sub New(ByVal s As Stream)
    Me.New()
    Load(s)
  End Sub

  Public Sub New(ByVal s As String)
    Me.New()
    Load(s)
  End Sub

  Public Sub Load(ByVal s As Stream)
    Dim rdr = New XmlTextReader(s)
    ' External entities are not fetched: the document comes from outside.
    rdr.XmlResolver = Nothing
    If rdr.ReadToFollowing("FILES") Then
      ' A missing or non-numeric Version becomes -1, and WriteDocumentToStream then leaves the
      ' attribute out.
      m_ver = GetAttribute(rdr, "Version", -1L)
      Try
        ' A missing Time gives an empty string, CDate fails, and the timestamp becomes Nothing, so
        ' no Time is written back.
        m_tstamp = CDate(GetAttribute(rdr, "Time", ""))
      Catch ex As Exception
        m_tstamp = Nothing
      End Try
      If Not rdr.IsEmptyElement Then
        rdr.ReadStartElement("FILES")
        ' Reading stops at the first element that is not FILE, and anything after it is ignored.
        While rdr.IsStartElement("FILE")
          Dim nm As String
          Dim data As String

          Try
            nm = rdr.GetAttribute("Name")
          Catch ex As Exception
            nm = Nothing
          End Try
          If rdr.IsEmptyElement Then
            data = String.Empty
            rdr.Skip()
          Else
            rdr.ReadStartElement("FILE")
            data = rdr.ReadString
            rdr.ReadEndElement()
          End If
          ' A FILE with no Name makes AddFile throw, which ends the load; entries read before it
          ' stay in the dictionary.
          AddFile(nm, data)
        End While
      End If
    End If
  End Sub

  Public Sub Load(ByVal s As String)
    Load(New StringStream(s))
  End Sub

  Public Sub Clear()
    m_files.Clear()
  End Sub

  Public Sub AddFile(ByVal name As String, ByVal data As String)
    If String.IsNullOrEmpty(name) Then Throw New ArgumentException("name must have a value", "name")
    ' Names differing only in case share one entry, which keeps the first name's case, and the
    ' later data replaces the earlier.
    If m_files.ContainsKey(name) Then
      m_files(name) = data
    Else
      m_files.Add(name, data)
    End If
  End Sub

  Private m_ver As Long = -1

  Public Property Version() As Long
    Get
      Return m_ver
    End Get
    Set(ByVal value As Long)
      m_ver = value
      ' Setting Version also stamps the current time, so Time records the last change of version.
      m_tstamp = Now
    End Set
  End Property


  Private m_tstamp As Nullable(Of Date) = Nothing


  Public ReadOnly Property Time() As Nullable(Of Date)
    Get
      Return m_tstamp
    End Get
  End Property

  Public Sub AddFile(ByVal pathname As String)
    AddFile(Path.GetFileName(pathname), ReadFullFile(pathname))
  End Sub

  Public Shared Function ReadFullFile(ByVal pathname As String) As String
    Dim st As StreamReader = Nothing
    Try
      st = New StreamReader(pathname)
      ' Exit Function skips the String.Empty fallback below, and Finally still closes the reader.
      ReadFullFile = st.ReadToEnd()
      Exit Function
    Catch ex As Exception
      Throw
    Finally
      Try
        ' If the StreamReader constructor threw, st is Nothing; the failing Close is swallowed so
        ' the original exception propagates.
        st.Close()
      Catch ex As Exception
      End Try
    End Try
    ReadFullFile = String.Empty
  End Function

  Public Shared Sub WriteFullFile(ByVal pathname As String, ByVal content As String)
    Dim st As StreamWriter = Nothing
    Try
      st = New StreamWriter(pathname, False)
      st.Write(content)
    Catch ex As Exception
      Throw
    Finally
      Try
        st.Close()
      Catch ex As Exception
      End Try
    End Try
  End Sub

  Private m_out As String = Nothing
  Private WithEvents m_sstr As StringStream = Nothing
  Public Function ToDocument() As String
    m_out = String.Empty
    m_sstr = New StringStream
    ' m_out gets its text only if the stream raises Save during this call; otherwise the result
    ' stays empty.
    WriteDocumentToStream(m_sstr)
    ToDocument = m_out
    Try
      m_sstr.Close()
    Catch ex As Exception
    End Try
    m_sstr = Nothing
    m_out = Nothing
  End Function

  Private Sub m_sstr_Save(ByVal s As String) Handles m_sstr.Save
    m_out = s
  End Sub

  Public Sub WriteDocumentToStream(ByVal s As Stream)
    Dim tr = New XmlTextWriter(s, Nothing)
    tr.WriteStartDocument()
    tr.WriteStartElement("FILES")
    ' A negative version means none is set, so the attribute is omitted.
    If m_ver >= 0 Then
      tr.WriteAttributeString("Version", m_ver.ToString)
    End If
    If m_tstamp.HasValue Then
      tr.WriteAttributeString("Time", m_tstamp)
    End If

    For Each kv In m_files
      tr.WriteStartElement("FILE")
      tr.WriteAttributeString("Name", kv.Key)
      If Not String.IsNullOrEmpty(kv.Value) Then
        tr.WriteString(kv.Value)
      End If
      tr.WriteEndElement()
    Next
    tr.WriteEndElement()
    tr.WriteEndDocument()
    tr.Close()
    ' This also closes the caller's stream, so the stream cannot be reused after this call.
    s.Close()
  End Sub

  Public Sub WriteToDirectory(ByVal path As String, _
        Optional ByVal callback As CountUpdate = Nothing)
    ' The counter starts at 1, so with three entries the callback receives (1,3), (2,3) and (3,3).
    Dim at = 1
    Dim count = m_files.Count
    For Each kv In m_files
      ' Skipped names still advance the counter and still trigger the callback.
      If IsRelativeName(kv.Key) Then
        WriteFullFile(System.IO.Path.Combine(path, kv.Key), kv.Value)
      End If
      If callback IsNot Nothing Then
        callback(at, count)
      End If
      at += 1
    Next
  End Sub

  Private Shared Function IsRelativeName(ByVal name As String) As Boolean
    If String.IsNullOrEmpty(name) OrElse System.IO.Path.IsPathRooted(name) Then Return False
    If name.IndexOf(System.IO.Path.VolumeSeparatorChar) >= 0 Then Return False
    For Each part In name.Split(New Char() {System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar})
      ' A segment of two or more characters made only of dots and spaces, such as "..", is
      ' rejected. A single "." passes, so "a/../b" fails but "a/./b" is accepted.
      If part.Length > 1 AndAlso part.Trim("."c, " "c).Length = 0 Then Return False
    Next
    Return True
  End Function

  Public Sub ForEachFile(ByVal act As FileAction)
    For Each kv In m_files
      act(kv.Key, kv.Value)
    Next
  End Sub

  Public Shared Function GetAttribute( _
    ByVal r As XmlReader, ByVal name As String, ByVal [Default] As String) As String
    Dim result = String.Empty
    Try
      result = r.GetAttribute(name)
    Catch ex As Exception
    End Try

    ' An empty attribute is treated the same as a missing one.
    If String.IsNullOrEmpty(result) Then
      Return [Default]
    End If

    Return result
  End Function

  Public Shared Function GetAttribute( _
    ByVal r As XmlReader, ByVal name As String, ByVal [Default] As Long) As Long
    Try
      ' The default goes through a string and back. A missing attribute returns it unchanged, and
      ' non-numeric text makes CLng fail and also falls back to it; for example, Version="abc"
      ' gives -1.
      Return CLng(GetAttribute(r, name, [Default].ToString))
    Catch ex As Exception
    End Try
    Return [Default]
  End Function
End Class
