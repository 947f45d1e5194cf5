' Resolves assemblies the runtime cannot find by loading them from resources embedded in the
' executing assembly. Initialize restores a packed list, splits it into records, and for each
' record either writes a resource to a file beside the executable or stores a
' requested-name-to-resource-name pair in m_AssemblyPaths, then hooks AssemblyResolve.
' CurrentDomain_AssemblyResolve looks the requested name up in that map, reads the resource bytes
' plus an optional symbol resource, and loads them from memory, or from a copy under the temp
' directory when a configured flag or a load failure calls for it. Results are cached in
' m_Assemblies under one lock, and nothing is resolved here until Initialize has attached the
' handler.
Imports System.IO
Imports System.Reflection

Namespace App

    Friend NotInheritable Class EmbeddedAssemblyLoader

        ''' <summary>
        ''' Cache from the requested assembly name (ResolveEventArgs.Name) to the loaded Assembly,
        ''' and also the lock object for the resolve handler; a stored Nothing is treated as a miss,
        ''' so a failed load is retried on the next request.
        ''' </summary>
        Private Shared ReadOnly m_Assemblies As New Hashtable

        ''' <summary>
        ''' Map from requested assembly name to manifest resource name, filled only by Initialize;
        ''' keys are matched by exact, case-sensitive equality.
        ''' </summary>
        Private Shared ReadOnly m_AssemblyPaths As New Hashtable

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Must run before any code whose dependencies are to come from embedded resources, since
        ''' the resolve handler is attached only at its end.
        ''' </summary>
        Friend Shared Sub Initialize()

            ' Each character of this literal is stored as its 16-bit complement and is restored by
            ' the loop below before the text is split.
            Dim strData As String = "ﾱﾐﾍﾋﾗﾚﾍﾑﾾﾏﾚﾇￓ" & ChrW(&HFFDF) & "ﾩﾚﾍﾌﾖﾐﾑￂￍ" & ChrW(&HFFD1) & "ￏ" & ChrW(&HFFD1) & "ￇ" & ChrW(&HFFD1) & "ￌￓ" & ChrW(&HFFDF) &
                "ﾼﾊﾓﾋﾊﾍﾚￂﾑﾚﾊﾋﾍﾞﾓￓ" & ChrW(&HFFDF) & "ﾯﾊﾝﾓﾖﾜﾴﾚﾆﾫﾐﾔﾚﾑￂﾑﾊﾓﾓﾟﾶﾳﾹￎￊ" & ChrW(&HFFD0) & ChrW(&HFFD0) &
                "ﾻﾝﾭﾞﾗﾷﾇ" & ChrW(&HFFC9) & "ﾭﾙﾑﾥ" & ChrW(&HFFC8) & "ﾼﾾￂￂﾟﾱﾐﾍﾋﾗﾚﾍﾑﾾﾏﾚﾇ" & ChrW(&HFFD1) &
                "ﾼﾞﾝﾖﾑﾚﾫﾭﾾﾼﾴ" & ChrW(&HFFD1) & "ﾾﾨﾼￓ" & ChrW(&HFFDF) & "ﾩﾚﾍﾌﾖﾐﾑￂￌ" & ChrW(&HFFD1) & ChrW(&HFFC8) & ChrW(&HFFD1) &
                "ￋ" & ChrW(&HFFD1) & "ￏￓ" & ChrW(&HFFDF) & "ﾼﾊﾓﾋﾊﾍﾚￂﾑﾚﾊﾋﾍﾞﾓￓ" & ChrW(&HFFDF) &
                "ﾯﾊﾝﾓﾖﾜﾴﾚﾆﾫﾐﾔﾚﾑￂﾑﾊﾓﾓﾟﾦ" & ChrW(&HFFC9) & "ﾚￎﾴﾕￇﾵￌﾦￍﾮﾰﾮﾗￋﾹﾒￋﾗￔﾾￂￂﾟﾱﾐﾍﾋﾗﾚﾍﾑﾾﾏﾚﾇ" & ChrW(&HFFD1) &
                "ﾼﾞﾝﾖﾑﾚﾫﾭﾾﾼﾴ" & ChrW(&HFFD1) & "ﾯﾍﾖﾒﾚﾈﾐﾐﾛￓ" & ChrW(&HFFDF) & "ﾩﾚﾍﾌﾖﾐﾑￂￎ" & ChrW(&HFFD1) & "ￏ" & ChrW(&HFFD1) &
                "ￏ" & ChrW(&HFFD1) & "ￏￓ" & ChrW(&HFFDF) & "ﾼﾊﾓﾋﾊﾍﾚￂﾑﾚﾊﾋﾍﾞﾓￓ" & ChrW(&HFFDF) &
                "ﾯﾊﾝﾓﾖﾜﾴﾚﾆﾫﾐﾔﾚﾑￂﾑﾊﾓﾓﾟﾅﾖﾽﾒￋￎﾌￍﾐﾐﾇﾯﾳﾸﾭￋﾮﾓￇￏ" & ChrW(&HFFD0) & "ﾾￂￂﾟﾱﾐﾍﾋﾗﾚﾍﾑﾾﾏﾚﾇ" & ChrW(&HFFD1) &
                "ﾱﾾﾾﾯￓ" & ChrW(&HFFDF) & "ﾩﾚﾍﾌﾖﾐﾑￂￍ" & ChrW(&HFFD1) & "ￏ" & ChrW(&HFFD1) & "ￍ" & ChrW(&HFFD1) & "ￏￓ" & ChrW(&HFFDF) &
                "ﾼﾊﾓﾋﾊﾍﾚￂﾑﾚﾊﾋﾍﾞﾓￓ" & ChrW(&HFFDF) & "ﾯﾊﾝﾓﾖﾜﾴﾚﾆﾫﾐﾔﾚﾑￂﾑﾊﾓﾓﾟﾊﾵﾞ" & ChrW(&HFFC8) &
                "ﾰﾪﾉﾧﾌﾝﾅﾻﾾￊﾬￊﾐﾈﾥￔﾮﾈￂￂﾟﾱﾐﾍﾋﾗﾚﾍﾑﾾﾏﾚﾇ" & ChrW(&HFFD1) & "ﾭﾹﾶﾻ" & ChrW(&HFFD1) & "ﾺﾯﾼﾘﾓﾐﾝﾞﾓￓ" & ChrW(&HFFDF) &
                "ﾩﾚﾍﾌﾖﾐﾑￂￍ" & ChrW(&HFFD1) & "ￎ" & ChrW(&HFFD1) & "ￎ" & ChrW(&HFFD1) & "ￏￓ" & ChrW(&HFFDF) &
                "ﾼﾊﾓﾋﾊﾍﾚￂﾑﾚﾊﾋﾍﾞﾓￓ" & ChrW(&HFFDF) & "ﾯﾊﾝﾓﾖﾜﾴﾚﾆﾫﾐﾔﾚﾑￂﾑﾊﾓﾓﾟￆﾞﾒﾚﾳﾕﾽﾭﾬﾝￆﾰ" & ChrW(&HFFD0) &
                "ﾥﾴￏￊﾰﾋﾓﾺﾘￂￂ"

            Dim achData As Char() = strData.ToCharArray()

            Dim i As Integer

            ' Start index and stride come from configuration; each visited character is replaced
            ' by its bitwise complement masked to 16 bits, so for example a code of &HFF00 becomes
            ' &H00FF.
            For i = EmbeddedResourceReader.ReadInt32(6472) To achData.Length - 1 Step EmbeddedResourceReader.ReadInt32(6476)

                achData(i) = ChrW((Not AscW(achData(i))) And &HFFFF)

            Next

            strData = New String(achData)

            Dim objAssemblies As String()

            Dim k As Integer

            ' The separator array's length and the one character set in it are configured values;
            ' String.Split keeps empty entries, so field positions within a record stay fixed.
            Dim achSeparators As Char() = New Char(EmbeddedResourceReader.ReadInt32(6480) - 1) {}

            achSeparators(EmbeddedResourceReader.ReadInt32(6484)) = ChrW(EmbeddedResourceReader.ReadInt32(6488))

            objAssemblies = strData.Split(achSeparators)

            ' A list shorter than the configured minimum is ignored completely, but the handler is
            ' still attached.
            If objAssemblies IsNot Nothing AndAlso objAssemblies.Length >= EmbeddedResourceReader.ReadInt32(6492) Then

                ' Entries are read as fixed-size records starting at k, with each field addressed
                ' as k plus a configured offset.
                For k = EmbeddedResourceReader.ReadInt32(6496) To objAssemblies.Length - 1 Step EmbeddedResourceReader.ReadInt32(6536)

                    ' A record whose marker field equals this string names a file to place next to
                    ' the executable; any other record becomes a lookup entry for the resolve
                    ' handler.
                    If objAssemblies(k + EmbeddedResourceReader.ReadInt32(6500)).Equals(EmbeddedStringReader.ReadString(19576)) Then

                        ' Any failure while extracting, such as an unwritable directory or missing
                        ' resource, is swallowed, so that record is skipped and the loop goes on.
                        Try

                            Dim objAssembly As [Assembly] = [Assembly].GetExecutingAssembly()

                            ' The target directory is that of the executing assembly's Location,
                            ' not the current working directory.
                            Dim strAssemblyPath As String = Path.Combine(Path.GetDirectoryName(objAssembly.Location), objAssemblies(k))

                            ' An existing file is kept as it is and never overwritten, even if its
                            ' contents differ from the resource.
                            If Not File.Exists(strAssemblyPath) Then

                                Dim strResourceNames As String() = objAssembly.GetManifestResourceNames()

                                For t As Integer = EmbeddedResourceReader.ReadInt32(6504) To strResourceNames.Length - 1 Step EmbeddedResourceReader.ReadInt32(6528)

                                    Dim strResourceName As String = strResourceNames(t)

                                    ' The resource is found by exact ordinal comparison with the
                                    ' record's resource-name field.
                                    If String.Equals(strResourceName, objAssemblies(k + EmbeddedResourceReader.ReadInt32(6508))) Then

                                        Using stmResource As Stream = objAssembly.GetManifestResourceStream(strResourceName)

                                            Dim abData As Byte() = ResourceStreamReader.ReadBytes(EmbeddedResourceReader.ReadInt32(6512), stmResource)

                                            Using stmFile As New FileStream(strAssemblyPath, CType(EmbeddedResourceReader.ReadInt32(6516), FileMode), CType(EmbeddedResourceReader.ReadInt32(6520), FileAccess))

                                                stmFile.Write(abData, EmbeddedResourceReader.ReadInt32(6524), abData.Length)

                                            End Using

                                        End Using

                                    End If

                                Next

                            End If

                        Catch

                        End Try

                    Else

                        ' A later record with the same name overwrites an earlier one.
                        m_AssemblyPaths(objAssemblies(k)) = objAssemblies(k + EmbeddedResourceReader.ReadInt32(6532))

                    End If

                Next

            End If

            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve

        End Sub

        ''' <summary>
        ''' Writes bytes to TempPath\name\(version + token) unless that file already exists, then
        ''' returns the path; for example name Foo.dll, version 1.0 and token x give
        ''' TempPath\Foo.dll\1.0x. Existing files are reused without comparing contents.
        ''' </summary>
        Private Shared Function LoadAssemblyUsingLoadedConfig(ByVal abData As Byte(), ByVal strAssemblyName As String, ByVal strVersion As String, ByVal strPublicKeyToken As String) As String

            strAssemblyName = Path.Combine(Path.GetTempPath(), strAssemblyName)

            Dim strFileName As String = Path.Combine(strAssemblyName, String.Concat(strVersion, strPublicKeyToken))

            If Not File.Exists(strFileName) Then

                Directory.CreateDirectory(strAssemblyName)

                Dim stmData As New FileStream(strFileName, CType(EmbeddedResourceReader.ReadInt32(6540), FileMode), CType(EmbeddedResourceReader.ReadInt32(6544), FileAccess))

                stmData.Write(abData, EmbeddedResourceReader.ReadInt32(6548), abData.Length)

                stmData.Close()

            End If

            Return strFileName

        End Function

        ''' <summary>
        ''' Runs on the thread that triggered the resolve; returning Nothing lets the runtime report
        ''' its normal load failure.
        ''' </summary>
        Private Shared Function CurrentDomain_AssemblyResolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As [Assembly]

            ' Serializes concurrent resolves so two threads cannot load the same assembly twice or
            ' race on the cache.
            SyncLock m_Assemblies

                Dim objAssembly As [Assembly] = Nothing

                Dim strAssemblyName As String = args.Name

                Dim strAssemblyPath As String = String.Empty

                ' Linear scan; the first key equal to the requested name wins, and its cached
                ' Assembly is returned when one exists.
                For Each strPath As String In m_AssemblyPaths.Keys

                    If strPath.Equals(strAssemblyName) Then

                        objAssembly = TryCast(m_Assemblies(strPath), [Assembly])

                        If objAssembly IsNot Nothing Then

                            Return objAssembly

                        End If

                        strAssemblyPath = TryCast(m_AssemblyPaths(strPath), String)

                        Exit For

                    End If

                Next

                ' The requested name is not one this loader serves.
                If strAssemblyPath.Length = 0 Then

                    Return Nothing

                End If

                Dim objCurrentAssembly As [Assembly] = [Assembly].GetExecutingAssembly()

                Dim strAssemblyNames As String() = objCurrentAssembly.GetManifestResourceNames()

                For z As Integer = EmbeddedResourceReader.ReadInt32(6552) To strAssemblyNames.Length - 1 Step EmbeddedResourceReader.ReadInt32(6584)

                    Dim strAssemblyItemName As String = strAssemblyNames(z)

                    If String.Equals(strAssemblyItemName, strAssemblyPath) Then

                        Dim objStream As Stream = objCurrentAssembly.GetManifestResourceStream(strAssemblyItemName)

                        ' The whole resource is read into memory; the same bytes feed both the
                        ' in-memory load and any temp-file copy.
                        Dim abData As Byte() = ResourceStreamReader.ReadBytes(EmbeddedResourceReader.ReadInt32(6556), objStream)

                        Dim abSymbols As Byte() = Nothing

                        Try

                            ' The symbol resource name is the assembly resource name plus a fixed
                            ' suffix; this suffixed value is also what names the temp directory
                            ' used below.
                            strAssemblyPath = strAssemblyPath & EmbeddedStringReader.ReadString(19579)

                            Dim strSymbolNames As String() = objCurrentAssembly.GetManifestResourceNames()

                            For ab As Integer = EmbeddedResourceReader.ReadInt32(6560) To strSymbolNames.Length - 1 Step EmbeddedResourceReader.ReadInt32(6568)

                                Dim strSymbolName As String = strSymbolNames(ab)

                                If String.Equals(strSymbolName, strAssemblyPath) Then

                                    Dim objSymbolStream As Stream = objCurrentAssembly.GetManifestResourceStream(strSymbolName)

                                    abSymbols = ResourceStreamReader.ReadBytes(EmbeddedResourceReader.ReadInt32(6564), objSymbolStream)

                                End If

                            Next

                        Catch ex As Exception

                        End Try

                        ' Whether to load from disk starts as a configured flag, using only its
                        ' low byte.
                        Dim blnLoadFromFile As Boolean = (EmbeddedResourceReader.ReadInt32(6572) And &HFF) <> 0

                        Try

                            ' With symbols present, a load that throws is retried once without
                            ' them.
                            If abSymbols Is Nothing Then

                                objAssembly = [Assembly].Load(abData)

                            Else

                                Try

                                    objAssembly = [Assembly].Load(abData, abSymbols)

                                Catch ex As Exception

                                    objAssembly = [Assembly].Load(abData)

                                End Try

                            End If

                        Catch ex As FileLoadException

                            ' On FileLoadException or BadImageFormatException the disk flag is
                            ' replaced by a separately configured value; any other exception
                            ' leaves this handler uncaught.
                            blnLoadFromFile = (EmbeddedResourceReader.ReadInt32(6576) And &HFF) <> 0

                        Catch ex As BadImageFormatException

                            blnLoadFromFile = (EmbeddedResourceReader.ReadInt32(6580) And &HFF) <> 0

                        End Try

                        If blnLoadFromFile Then

                            ' The version part of the temp file name is derived from the requested
                            ' assembly name.
                            Dim strVersion As String = FileVersionInfo_FileVersion(strAssemblyName)

                            Dim strNewAssemblyPath As String = LoadAssemblyUsingLoadedConfig(abData, strAssemblyPath, strVersion, EmbeddedStringReader.ReadString(19582))

                            If abSymbols IsNot Nothing Then

                                ' Symbol bytes go into the same directory under a different
                                ' suffix, so they sit next to the written assembly.
                                Dim strSymbolPath As String = LoadAssemblyUsingLoadedConfig(abSymbols, strAssemblyPath, strVersion, EmbeddedStringReader.ReadString(19591))

                            End If

                            ' LoadFile loads from the exact temp path, so the copy must stay there
                            ' while the process runs.
                            objAssembly = [Assembly].LoadFile(strNewAssemblyPath)

                        End If

                        ' Cached under the requested name, which is the same key the lookup above
                        ' compares against.
                        m_Assemblies(strAssemblyName) = objAssembly

                        Return objAssembly

                    End If

                Next

                Return Nothing

            End SyncLock

        End Function

        ''' <summary>
        ''' Finds a configured character in the name and, if its index reaches a configured
        ''' threshold, calls Remove(start, index); with start 0 and the character at index 5, the
        ''' first five characters are dropped and the character and the rest remain. IndexOf gives
        ''' -1 when the character is absent.
        ''' </summary>
        Private Shared Function FileVersionInfo_FileVersion(ByVal strName As String) As String

            Dim intOffset As Integer = strName.IndexOf(ChrW(EmbeddedResourceReader.ReadInt32(6588)))

            If intOffset >= EmbeddedResourceReader.ReadInt32(6592) Then

                strName = strName.Remove(EmbeddedResourceReader.ReadInt32(6596), intOffset)

            End If

            Return strName

        End Function

    End Class

End Namespace
