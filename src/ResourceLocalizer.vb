' Looks up localized strings from file-based resources for the current thread's UI culture.
' Initialize must succeed first: it sets the culture, builds the resource manager and checks that
' a "lang" entry resolves. Until then, GetResourceString just returns the caller's default.
' SetCulture switches the UI culture used by later lookups.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic


Friend NotInheritable Class ResourceLocalizer

    ''' <summary>
    ''' Set only after Initialize fully succeeds, and gates every lookup in GetResourceString.
    ''' </summary>
    Dim bInit As Boolean
    Dim Language As String
    Dim ResourceFile As String

    Dim rM As Resources.ResourceManager

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Initialize(ByVal _Language As String, ByVal _ResourceFile As String) As Boolean
        Language = _Language
        If Language Is Nothing Then
            Language = "en-GB"
        ElseIf Language.Length = 0 Then
            Language = "en-GB"
        End If
        ResourceFile = _ResourceFile

        If ResourceFile.Length = 0 Then
            Initialize = False
            Exit Function
        End If

        Try
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(Language)
            ' The second argument is the directory holding the .resources files for base name
            ' PollQueryResources; with no culture-specific file, lookups fall back to the neutral
            ' one.
            rM = System.Resources.ResourceManager.CreateFileBasedResourceManager("PollQueryResources", ResourceFile, Nothing)
            'test
            Dim sTest As String = rM.GetString("lang")
            ' A missing or empty "lang" entry counts as a failed load, so bInit stays False.
            If sTest Is Nothing OrElse sTest.Length = 0 Then
                Initialize = False
                Exit Function
            End If
        Catch exA As System.ArgumentException
            Initialize = False
            Exit Function
        Catch exB As System.InvalidOperationException
            Initialize = False
            Exit Function
        Catch exC As System.Resources.MissingManifestResourceException
            Initialize = False
            Exit Function
        End Try

        bInit = True
        Initialize = True
    End Function

    Public Function GetResourceString(ByVal aKey As String, ByVal defResponse As String) As String
        Dim s As String = String.Empty
        If defResponse Is Nothing Then defResponse = String.Empty
        If aKey Is Nothing Then
            Return defResponse
        ElseIf Not (bInit) Then
            Return defResponse
        End If
        Try
            s = rM.GetString(aKey)
        Catch exA As System.ArgumentException
            s = defResponse
        Catch exB As System.InvalidOperationException
            s = defResponse
        Catch exC As System.Resources.MissingManifestResourceException
            s = defResponse
        End Try

        ' GetString yields Nothing for a key absent from the resources, so the default is returned
        ' then.
        If s Is Nothing Then Return defResponse Else Return s
    End Function

    Public Function SetCulture(ByVal _Language As String) As Boolean
        If _Language Is Nothing Then
            SetCulture = False
        Else
            ' True lets the culture use the user's overridden settings; the existing manager keeps
            ' serving lookups in the new culture.
            System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(_Language, True)
            Language = _Language
            SetCulture = True
        End If
    End Function

End Class
