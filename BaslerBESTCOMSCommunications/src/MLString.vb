Imports Basler.BESTCOMS.Communications.MLString

''' <summary>
''' This module contains various string methods used by other modules
''' </summary>
Module MLString

#Region "Create new resource manager"
    ' Moved this onto separate line for debugging purposes.
    Public ResMgr As Resources.ResourceManager = New Resources.ResourceManager(ml_Resource_Name, System.Reflection.Assembly.GetExecutingAssembly())

#End Region

    Public SupportedCultures() As String = New String() {"zh-CHS", "de", "en", "es", "fr", "pt", "ru", "en-JM"}

    Private RootNamespace As String = "Basler.BESTCOMS.Communications"


#Region "used to reteive the resourcename of the embedded language resource file"

    ''' <summary>
    '''   Get the name of the embedded language resource file
    ''' </summary>
    ''' <returns>The name of resource file</returns>
    ''' <remarks>
    '''   Strips illegal characters such as spaces and dashes from the resource file name
    '''   Visual Studio will do the same when embedding language resource file
    ''' </remarks>
    Private Function ml_Resource_Name() As String

        ' Replace any spaces in the assembly name with underscores
        Dim assemblyName As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
        ' Resource names embed the assembly name with spaces and dashes turned into
        ' underscores. If this does not match, every lookup falls back to its default.
        assemblyName = assemblyName.Replace(" "c, "_"c)
        assemblyName = assemblyName.Replace("-"c, "_"c)

        ' For an assembly named "Comms Lib-2" this gives "Comms_Lib_2.MultiLang".
        Return [String].Format("{0}.MultiLang", assemblyName)

    End Function

#End Region

#Region "Function used to get string from resource file"


    ''' <summary>
    '''   Returns the string that matches the requested string ID.
    ''' </summary>
    ''' <param name="stringID">
    '''   The ID number of the requested string.
    ''' </param>
    ''' <param name="text">
    '''   Optional. The default string to return if a string with the requested
    '''   ID could not be found in the resource file.
    ''' </param>
    ''' <returns>
    '''   A String that matches the requested string ID.
    ''' </returns>
    Public Function ml_string(ByVal stringID As Integer, Optional ByVal text As String = "") As String
        Dim retval As String = Nothing

        Try
            ' Keys are the ID with a leading underscore, so 512 looks up "_512".
            retval = ResMgr.GetString(String.Format("_{0}", stringID))
        Catch ex As System.Exception
            retval = text
        End Try

        ' A missing key returns Nothing rather than throwing, so both a missing key and a
        ' failed lookup yield the supplied default.
        If retval Is Nothing Then
            retval = text
        End If


        Return retval

    End Function

    ''' <summary>
    ''' Same lookup as ml_string, but the fallback is always an empty string, never Nothing.
    ''' </summary>
    Public Function ml_resource(ByVal StringID As Integer) As String
        Dim retval As String = Nothing
        Try
            retval = ResMgr.GetString(String.Format("_{0}", StringID))
        Catch ex As System.Exception
            retval = String.Empty
        End Try
        If retval Is Nothing Then
            retval = String.Empty
        End If
        Return retval
    End Function

#End Region

End Module
