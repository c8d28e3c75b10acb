Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text

Partial Public Class vmSettings
    Inherits mBase

    ''' <summary>
    ''' Kept so that hosts created in LoadSettings and ManuallyAddHost receive it, and so
    ''' RemoveHostFromActiveList can clear the active IP on its connection.
    ''' </summary>
    Private Property MyParent As vmRemoteDisplay

    ''' <summary>
    ''' Used as the name of the folder under CommonApplicationData that holds Settings.txt and the
    ''' Flags subfolder.
    ''' </summary>
    Public Property ApplicationName As String = "pelviRiaWizRemoteDisplayV2"
    ''' <summary>
    ''' Order matters: commands are wired first, then folders and a default file are created, and
    ''' LoadSettings runs last. Any file written here therefore holds the field defaults, which
    ''' loading then reads back. Each step has its own Try, so a failure in one still lets the later
    ''' steps run.
    ''' </summary>
    Public Sub New(DF As vmRemoteDisplay)
        Me.MyParent = DF
        Me.WireUpCommands()

        Try
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName) = False Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName)
                ' Runs only when the folder was just created, so a fresh install gets a settings
                ' file holding the defaults.
                Me.SaveSettings()
            End If
        Catch ex As Exception

        End Try

        Try
            If Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName & "\Flags") = False Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName & "\Flags")
            End If

        Catch ex As Exception

        End Try

        Try
            ' Covers a folder that exists but has no settings file, for example after the file was
            ' deleted by hand.
            If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName & "\Settings.txt") = False Then
                Me.SaveSettings()
            End If
        Catch ex As Exception

        End Try

        Me.LoadSettings()

    End Sub

#Region "Settings"
    Private _PreParseCategory As Boolean = False
    ''' <summary>
    ''' The setter saves at once, so each change is persisted. LoadSettings writes the backing field
    ''' directly to avoid saving a half-loaded state.
    ''' </summary>
    Public Property PreParseCategory As Boolean
        Get
            Return Me._PreParseCategory
        End Get
        Set(value As Boolean)
            Me._PreParseCategory = value
            Me.OnPropertyChanged("PreParseCategory")

            Me.SaveSettings()
        End Set
    End Property

    ''' <summary>
    ''' Holds discovered and manual hosts together; only entries flagged isManualHost are written to
    ''' disk.
    ''' </summary>
    Private _ActiveHosts As New ObjectModel.ObservableCollection(Of mConnectionHostObject)
    Public Property ActiveHosts As ObjectModel.ObservableCollection(Of mConnectionHostObject)
        Get
            Return Me._ActiveHosts
        End Get
        Set(value As ObjectModel.ObservableCollection(Of mConnectionHostObject))
            Me._ActiveHosts = value
            Me.OnPropertyChanged("ActiveHosts")
        End Set
    End Property

    Private _LivestreamIP As String = "results.livestream.example"
    ''' <summary>
    ''' The address Settings.txt keeps. Local mode points LivestreamIP at the local timing server
    ''' for the session only.
    ''' </summary>
    Private _SavedLivestreamIP As String = _LivestreamIP
    ''' <summary>
    ''' The setter neither saves nor touches _SavedLivestreamIP, so a value set here lasts only for
    ''' the session.
    ''' </summary>
    Public Property LivestreamIP As String
        Get
            Return Me._LivestreamIP
        End Get
        Set(value As String)
            Me._LivestreamIP = value
            Me.OnPropertyChanged("LivestreamIP")
        End Set
    End Property

    Private _LivestreamPort As Integer = 11111
    ''' <summary>
    ''' Saves on every set, like PreParseCategory.
    ''' </summary>
    Public Property LivestreamPort As Integer
        Get
            Return Me._LivestreamPort
        End Get
        Set(value As Integer)
            Me._LivestreamPort = value
            Me.OnPropertyChanged("LivestreamPort")
            Me.SaveSettings()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the whole file from current state, one "Key,value" line per setting. The IP line
    ''' comes from _SavedLivestreamIP, not LivestreamIP.
    ''' </summary>
    Public Sub SaveSettings()
        ' This header starts with an apostrophe, which LoadSettings treats as a comment line.
        Dim MyTextLine As String = "'Settings files, make sure you know what you are doing!" & vbCrLf

        MyTextLine = MyTextLine & "PreParseCategory," & Me.PreParseCategory.ToString & vbCrLf
        MyTextLine = MyTextLine & "LivestreamIP," & Me._SavedLivestreamIP & vbCrLf
        MyTextLine = MyTextLine & "LivestreamPort," & Me.LivestreamPort.ToString & vbCrLf

        Dim sWorkLine As String = ""
        For Each mManualHost In Me.ActiveHosts
            If mManualHost.isManualHost Then

                If sWorkLine = "" Then
                    sWorkLine = "ActiveHosts," & mManualHost.HostName
                Else
                    sWorkLine = sWorkLine & "#" & mManualHost.HostName
                End If

                For Each MyIP In mManualHost.IPs
                    sWorkLine = sWorkLine & ";" & MyIP.IPAddress
                Next

            End If
        Next

        ' With no manual hosts the ActiveHosts line is left out entirely.
        If sWorkLine <> "" Then
            MyTextLine = MyTextLine & sWorkLine & vbCrLf
        End If

        Dim MyFileName As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName & "\Settings.txt"

        Try
            ' The old file is removed first, so the writer always starts from an empty file.
            If System.IO.File.Exists(MyFileName) Then Kill(MyFileName)
        Catch ex As Exception

        End Try

        Using mStreamWriter As StreamWriter = New StreamWriter(MyFileName)
            mStreamWriter.Write(MyTextLine)
            mStreamWriter.Flush()
            mStreamWriter.Close()
        End Using

        ' Runs after the writer is closed, so the access rule is applied to the finished file.
        Me.GrantAccess(MyFileName)

    End Sub
    ''' <summary>
    ''' Reads the file line by line until ReadLine returns Nothing. Each line is split on commas;
    ''' field 0 selects the setting and field 1 is its value. A bad line fails only inside its own
    ''' Try, so the remaining lines still load.
    ''' </summary>
    Private Sub LoadSettings()
        Try
            Dim MyFileName As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Me.ApplicationName & "\Settings.txt"

            Dim sr As New System.IO.StreamReader(MyFileName, Encoding.UTF8)

            Dim myLine As String

            Do
                myLine = sr.ReadLine

                ' Skips lines starting with an apostrophe, a slash or whitespace, and empty lines.
                If Mid(myLine, 1, 1) <> "'" And Mid(myLine, 1, 1) <> "/" And Trim(Mid(myLine, 1, 1)) <> "" Then
                    Try
                        Dim MyWorkArray As String() = myLine.Split(",")

                        Select Case MyWorkArray(0)

                            Case "LivestreamIP"
                                Me._LivestreamIP = Trim(MyWorkArray(1))
                                ' Keeps the address to save equal to the loaded one until
                                ' something changes it.
                                Me._SavedLivestreamIP = Me._LivestreamIP
                                Me.OnPropertyChanged("LivestreamIP")

                            Case "LivestreamPort"
                                If IsNumeric(Trim(MyWorkArray(1))) Then
                                    Me._LivestreamPort = CInt(Trim(MyWorkArray(1)))
                                Else
                                    ' A non-numeric value, such as "abc", falls back to the
                                    ' default 11111.
                                    Me._LivestreamPort = 11111
                                End If
                                Me.OnPropertyChanged("LivestreamPort")

                            Case "PreParseCategory"
                                ' The comparison ignores case, so "true" and "True" both count;
                                ' any other text gives False.
                                If Trim(MyWorkArray(1)).ToUpper = "TRUE" Then
                                    Me._PreParseCategory = True
                                Else
                                    Me._PreParseCategory = False
                                End If
                                Me.OnPropertyChanged("PreParseCategory")

                            Case "ActiveHosts"
                                Dim HostStrings As String() = Trim(MyWorkArray(1)).Split("#")
                                For Each MyHost In HostStrings
                                    Dim IPAdressString As String() = MyHost.Split(";")
                                    Dim iPAdressStringLength As Integer = IPAdressString.Length
                                    If iPAdressStringLength > 1 Then
                                        Dim mNewHost As New mConnectionHostObject(Me.MyParent)
                                        mNewHost.HostName = Trim(IPAdressString(0))
                                        mNewHost.isManualHost = True

                                        For SubCounter = 1 To iPAdressStringLength - 1
                                            Dim mConnection As New mConnectionIPAdresses(mNewHost, mNewHost.HostName)
                                            mConnection.IPAddress = IPAdressString(SubCounter)
                                            mNewHost.IPs.Add(mConnection)
                                        Next

                                        ' Each host goes to the front, so file order is reversed:
                                        ' "A#B" loads as B then A, and the next save writes "B#A".
                                        Me.ActiveHosts.Insert(0, mNewHost)
                                    End If

                                Next

                            Case Else
                                Debug.Print("Other Option: " & myLine)

                        End Select


                    Catch ex As Exception

                    End Try

                End If

            Loop Until myLine Is Nothing
            sr.Close()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the first host with a matching name is removed. The file is saved even when no match is
    ''' found.
    ''' </summary>
    Public Sub RemoveHostFromActiveList(HostName As String)
        Dim ToRemoveItem As Integer
        Dim FoundToRemove As Boolean = False
        Dim FoundEmptyIP As Boolean = False

        ' ToRemoveItem is only incremented past non-matching hosts, so when the loop exits early
        ' it holds the index of the match.
        For mCounter = 0 To Me.ActiveHosts.Count - 1
            Dim myHost As mConnectionHostObject = Me.ActiveHosts(mCounter)
            If myHost.HostName = HostName Then
                FoundToRemove = True

                For Each myIP In myHost.IPs
                    If myIP.isCurrentActiveIP Then
                        FoundEmptyIP = True
                        Exit For
                    End If
                Next

                Exit For
            End If
            ToRemoveItem = ToRemoveItem + 1
        Next

        If FoundToRemove Then
            Me.ActiveHosts.RemoveAt(ToRemoveItem)
            If FoundEmptyIP Then
                ' The removed host held the connection's current IP, so the parent connection is
                ' left with no active IP.
                Me.MyParent.iPicoConnection.ActiveIPObject = Nothing
            End If
        End If

        Me.SaveSettings()

    End Sub

    ''' <summary>
    ''' An empty or cancelled input adds nothing. Otherwise the first host already holding the same
    ''' IP is dropped, and a new "Manual Host" with that single IP is put at the front.
    ''' </summary>
    Public Sub ManuallyAddHost()
        Dim NewHostIP As String = InputBox("Please enter the IP Address of the new host.", "Manually add a host.", "127.0.0.1")
        If Trim(NewHostIP) <> "" Then
            Dim ToRemoveItem As Integer
            Dim FoundToRemove As Boolean = False
            For mCounter = 0 To Me.ActiveHosts.Count - 1
                Dim myHost As mConnectionHostObject = Me.ActiveHosts(mCounter)

                For Each mHostIPAdress In myHost.IPs
                    If mHostIPAdress.IPAddress = NewHostIP Then
                        FoundToRemove = True
                        Exit For
                    End If
                Next

                If FoundToRemove Then Exit For
                ToRemoveItem = ToRemoveItem + 1
            Next

            If FoundToRemove Then Me.ActiveHosts.RemoveAt(ToRemoveItem)

            Dim NewManualHost As New mConnectionHostObject(Me.MyParent)
            NewManualHost.HostName = "Manual Host"
            NewManualHost.isManualHost = True

            Dim NewManualHostIP As New mConnectionIPAdresses(NewManualHost, "Manual Host")
            NewManualHostIP.IPAddress = NewHostIP

            NewManualHost.IPs.Add(NewManualHostIP)
            Me.ActiveHosts.Insert(0, NewManualHost)
            ' Called only after the host is in ActiveHosts, then the list is saved.
            NewManualHost.CheckIPs()

            Me.SaveSettings()
        End If

    End Sub

    ''' <summary>
    ''' Adds an allow rule giving the Everyone group full control over the file, so other accounts
    ''' can rewrite it in the shared folder. Returns True on every path, including a missing file or
    ''' a failed ACL change.
    ''' </summary>
    Private Function GrantAccess(ByVal sFile As String) As Boolean
        Try
            If Not File.Exists(sFile) Then Return True
            Dim oFso As New IO.DirectoryInfo(sFile)
            Dim oDs As DirectorySecurity = oFso.GetAccessControl
            Dim oAr As New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), FileSystemRights.FullControl, InheritanceFlags.None, PropagationFlags.NoPropagateInherit, AccessControlType.Allow)
            oDs.AddAccessRule(oAr)
            oFso.SetAccessControl(oDs)

        Catch ex As Exception

        End Try

        Return True
    End Function
#End Region

#Region "Commands"
    Public Property DoAddManualHost As DoAddManualHostCommand


    ''' <summary>
    ''' Called first in the constructor, so the command exists before any binding reads it.
    ''' </summary>
    Private Sub WireUpCommands()
        Me.DoAddManualHost = New DoAddManualHostCommand(Me)
    End Sub

#End Region

End Class
