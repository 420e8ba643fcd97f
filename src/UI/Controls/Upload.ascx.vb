Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Entities.Portals
Imports System.Web.UI.HtmlControls

Namespace UI.Controls

    ''' <summary>
    ''' Wraps an Uploadify file picker. Properties collect options and handler bodies, and Page_Load
    ''' turns them into client functions named after ClientID, plus a
    ''' LoadUploadVariables_&lt;ClientID&gt; function that starts the plugin. Uploaded names come
    ''' back through a hidden field, which UploadedFileURL and UploadedFileURLs parse.
    ''' </summary>
    Public Class Upload
        Inherits UserControl

#Region "Private Members"

        ' Each handler is built from its template, so setting a script again replaces it.
        Private Const OnAllCompleteTemplate As String = "function [FUNCTIONNAME](event, data) { [SCRIPT] }"
        ''' <summary>
        ''' Page_Load fills [FUNCTIONNAME] with the handler name plus ClientID, e.g. "onComplete" +
        ''' "dnn_ctr5_Upload1", so each control instance gets its own functions.
        ''' </summary>
        Private Const OnCompleteTemplate As String = "function [FUNCTIONNAME](event, queueID, fileObj, response) { [SCRIPT] }"
        Private Const OnErrorTemplate As String = "function [FUNCTIONNAME](event, queueID, fileObj, errorObj) { [SCRIPT] }"
        Private Const OnProgressTemplate As String = "function [FUNCTIONNAME](event, queueID, fileObj, data) { [SCRIPT]}"
        Private Const OnSelectTemplate As String = "function [FUNCTIONNAME](event, queueID, fileObj) { [SCRIPT]}"
        ''' <summary>
        ''' Sent as the unquoted 'auto' value, lower-cased to true or false.
        ''' </summary>
        Private _Auto As Boolean = True
        Private _ButtonText As String = "BROWSE"
        Private _FileDesc As String
        Private _FileExt As String
        ''' <summary>
        ''' Used both as the 'folder' option sent to the upload script and as the base of
        ''' UploadedFileURL and UploadedFileURLs; FilePath returns this same value.
        ''' </summary>
        Private _Folder As String
        ''' <summary>
        ''' Handler fields start as the bare template, so an unset handler still renders as an empty
        ''' function once the getter strips its [SCRIPT] placeholder.
        ''' </summary>
        Private _OnAllComplete As String = OnAllCompleteTemplate
        Private _OnComplete As String = OnCompleteTemplate
        Private _OnError As String = OnErrorTemplate
        Private _OnProgress As String = OnProgressTemplate
        Private _OnSelect As String = OnSelectTemplate
        ''' <summary>
        ''' Created on first read of ScriptData; GenerateScriptData reads the field itself and so
        ''' gives an empty object when it was never touched.
        ''' </summary>
        Private _ScriptData As Dictionary(Of String, String)
        ''' <summary>
        ''' Emitted inside quotes, so the text is passed to the plugin as is.
        ''' </summary>
        Private _SizeLimit As String = "262000000"

        ''' <summary>
        ''' Plain public fields, emitted unquoted as the 'width' and 'height' options.
        ''' </summary>
        Public Height As Integer = 30
        Public Width As Integer = 110

#End Region

#Region "Public Properties"

        Public Property Auto() As Boolean
            Get
                Return _Auto
            End Get
            Set(ByVal value As Boolean)
                _Auto = value
            End Set
        End Property

        Public Property ButtonText() As String
            Get
                Return _ButtonText
            End Get
            Set(ByVal value As String)
                _ButtonText = value
            End Set
        End Property

        Public Property FileDesc() As String
            Get
                Return _FileDesc
            End Get
            Set(ByVal value As String)
                _FileDesc = value
            End Set
        End Property

        Public Property FileExt() As String
            Get
                Return _FileExt
            End Get
            Set(ByVal value As String)
                _FileExt = value
            End Set
        End Property

        Public ReadOnly Property FilePath() As String
            Get
                Return _Folder
            End Get
        End Property

        ''' <summary>
        ''' The client ID the init function passes to jQuery to attach the plugin.
        ''' </summary>
        Public ReadOnly Property FileUploadID() As String
            Get
                Return fileUpload.ClientID
            End Get
        End Property

        Public Property Folder() As String
            Get
                Return _Folder
            End Get
            Set(ByVal value As String)
                _Folder = value
            End Set
        End Property

        ''' <summary>
        ''' The setter wraps the body in its template; the getter returns that source with [SCRIPT]
        ''' removed and [FUNCTIONNAME] left for Page_Load. Setting "alert(1);" reads back as
        ''' "function [FUNCTIONNAME](event, data) { alert(1); }".
        ''' </summary>
        Public Property OnAllComplete() As String
            Get
                Return _OnAllComplete.Replace("[SCRIPT]", "")
            End Get
            Set(ByVal value As String)
                _OnAllComplete = OnAllCompleteTemplate.Replace("[SCRIPT]", value)
            End Set
        End Property

        Public Property OnComplete() As String
            Get
                Return _OnComplete.Replace("[SCRIPT]", "")
            End Get
            Set(ByVal value As String)
                _OnComplete = OnCompleteTemplate.Replace("[SCRIPT]", value)
            End Set
        End Property

        Public Property OnProgress() As String
            Get
                Return _OnProgress.Replace("[SCRIPT]", "")
            End Get
            Set(ByVal value As String)
                _OnProgress = OnProgressTemplate.Replace("[SCRIPT]", value)
            End Set
        End Property

        Public Property OnSelect() As String
            Get
                Return _OnSelect.Replace("[SCRIPT]", "")
            End Get
            Set(ByVal value As String)
                _OnSelect = OnSelectTemplate.Replace("[SCRIPT]", value)
            End Set
        End Property

        ''' <summary>
        ''' Stored in _OnError and wired to the plugin's 'onError' option as onUploadError plus
        ''' ClientID.
        ''' </summary>
        Public Property OnUploadError() As String
            Get
                Return _OnError.Replace("[SCRIPT]", "")
            End Get
            Set(ByVal value As String)
                _OnError = OnErrorTemplate.Replace("[SCRIPT]", value)
            End Set
        End Property

        ''' <summary>
        ''' The getter never returns Nothing, so callers can add pairs directly, e.g.
        ''' ScriptData.Add("mid", "5"); setting Nothing is undone by the next read.
        ''' </summary>
        Public Property ScriptData() As Dictionary(Of String, String)
            Get
                If _ScriptData Is Nothing Then
                    _ScriptData = New Dictionary(Of String, String)
                End If
                Return _ScriptData
            End Get
            Set(ByVal value As Dictionary(Of String, String))
                _ScriptData = value
            End Set
        End Property

        Public Property SizeLimit() As String
            Get
                Return _SizeLimit
            End Get
            Set(ByVal value As String)
                _SizeLimit = value
            End Set
        End Property

        Public ReadOnly Property StatusClientID() As String
            Get
                Return panStatus.ClientID
            End Get
        End Property

        ''' <summary>
        ''' Client ID of the hidden field whose ';'-separated value the URL properties below parse.
        ''' </summary>
        Public ReadOnly Property UploadedFileNameClientID() As String
            Get
                Return UploadedFileName.ClientID
            End Get
        End Property

        ''' <summary>
        ''' Returns the URL of the first name in the hidden field, or Nothing when it is empty.
        ''' Example: Folder "/Portals/0/img" and value "a.jpg;b.jpg;" give "Portals/0/img/a.jpg",
        ''' resolved by Page.ResolveUrl.
        ''' </summary>
        Public ReadOnly Property UploadedFileURL() As String
            Get
                If String.IsNullOrEmpty(UploadedFileName.Value) Then
                    Return Nothing
                Else
                    Dim tmpFileName As String
                    ' Trimming the trailing ';' keeps a single name such as "a.jpg;" out of the
                    ' split branch.
                    tmpFileName = UploadedFileName.Value.TrimEnd(New Char() {";"c})
                    If tmpFileName.Contains(";") Then
                        ' Leading slashes are removed from Folder before joining; Folder must be
                        ' set, since TrimStart on Nothing throws NullReferenceException.
                        Return Page.ResolveUrl(Folder.TrimStart(New Char() {"/"c}) + "/" + tmpFileName.Split((New Char() {";"c}))(0))
                    Else
                        Return Page.ResolveUrl(Folder.TrimStart(New Char() {"/"c}) + "/" + tmpFileName)
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gives one URL per ';'-separated name, or an empty collection, never Nothing, when the
        ''' field is empty. "a.jpg;b.jpg;" yields two URLs, and an empty segment such as in
        ''' "a.jpg;;b.jpg" yields one ending in "/".
        ''' </summary>
        Public ReadOnly Property UploadedFileURLs() As StringCollection
            Get
                Dim tmpFileURL As New StringCollection
                If String.IsNullOrEmpty(UploadedFileName.Value) Then
                    Return tmpFileURL
                Else
                    Dim tmpFileNames As String
                    Dim tmpSingleFileName As String
                    tmpFileNames = UploadedFileName.Value.TrimEnd(New Char() {";"c})
                    If tmpFileNames.Contains(";") Then
                        For Each tmpSingleFileName In tmpFileNames.Split((New Char() {";"c}))
                            tmpFileURL.Add(Page.ResolveUrl(Folder.TrimStart(New Char() {"/"c}) + "/" + tmpSingleFileName))
                        Next
                        Return tmpFileURL
                    Else
                        tmpFileURL.Add(Page.ResolveUrl(Folder.TrimStart(New Char() {"/"c}) + "/" + tmpFileNames))
                        Return tmpFileURL
                    End If
                End If
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Builds a JavaScript object literal with every key and value in single quotes.
        ''' {"mid":"5","tab":"3"} gives "{ 'mid' : '5' , 'tab' : '3' }", and an unset or empty
        ''' dictionary gives "{  }".
        ''' </summary>
        Public Function GenerateScriptData() As String
            Dim scriptData As String = ""
            If _ScriptData IsNot Nothing Then
                Dim blnFirst As Boolean = True
                For Each kvp As KeyValuePair(Of String, String) In _ScriptData
                    ' blnFirst keeps the " , " separator off the first pair.
                    If blnFirst Then
                        scriptData &= String.Format("'{0}' : '{1}'", kvp.Key, kvp.Value)
                    Else
                        scriptData &= String.Format(" , '{0}' : '{1}'", kvp.Key, kvp.Value)
                    End If
                    blnFirst = False

                Next
            End If
            Return "{ " + scriptData + " }"
        End Function

        ''' <summary>
        ''' Page_Load only defines LoadUploadVariables_&lt;ClientID&gt;; this registers a startup
        ''' call to it through ScriptManager, which also works on partial postbacks inside an
        ''' UpdatePanel.
        ''' </summary>
        Public Sub Reload()
            ScriptManager.RegisterStartupScript(Page, GetType(Page), "LoadVars" + ClientID, "LoadUploadVariables_" + ClientID + "();", True)
        End Sub

        Public Sub ClearUploadedFileName()
            ' With the field empty, UploadedFileURL returns Nothing and UploadedFileURLs an empty
            ' collection.
            UploadedFileName.Value = ""
        End Sub

#End Region

#Region "Event Handlers"

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            Try
                'Resolve URLs
                Dim scriptsPath As String = ResolveUrl("../../Resources/Uploadify/")
                ' The paths climb two folders from this control's location to reach the module's
                ' Resources and Handlers folders.
                Dim flashFile As String = ResolveUrl("../../Resources/Uploadify/uploadify.swf")
                Dim cancelImage As String = ResolveUrl("../../Resources/Uploadify/images/cancel.png")
                Dim uploadHandler As String = ResolveUrl("../../Handlers/Upload.ashx")

                'Register Script on every request: a postback's page carries only the scripts registered for it
                'Load Uploadify Script refrences
                Page.ClientScript.RegisterClientScriptInclude(GetType(Page), "LoadUploadify", Page.ResolveUrl(scriptsPath + "jquery.uploadify.js"))
                ' All includes and the stylesheet use fixed keys with GetType(Page), so with
                ' several upload controls on a page each is emitted once.
                Page.ClientScript.RegisterClientScriptInclude(GetType(Page), "LoadUploadifySWF", Page.ResolveUrl(scriptsPath + "swfobject.js"))

                'Load Stylesheet
                Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "LoadUploadifyCSS", _
                                                            "<link rel=""Stylesheet"" type=""text/css"" href=""" + Page.ResolveUrl(scriptsPath + "uploadify.css") + """ />")

                'Load Dynamic Scripts
                Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "InitLoadScrpts" + ClientID, OnSelect.Replace("[FUNCTIONNAME]", "onSelect" + ClientID) + OnComplete.Replace("[FUNCTIONNAME]", "onComplete" + ClientID) + OnAllComplete.Replace("[FUNCTIONNAME]", "onAllComplete" + ClientID) + OnProgress.Replace("[FUNCTIONNAME]", "onProgress" + ClientID) + OnUploadError.Replace("[FUNCTIONNAME]", "onUploadError" + ClientID), True)

                'Declair path Variables (probably could be done within dynamic sript reference file).
                Dim uploadVarsScript As String = "function LoadUploadVariables_" + ClientID + "() { " + _
                                                 "jQuery('#" + fileUpload.ClientID + "').uploadify({" + _
                                                 "'uploader': '" + flashFile + "','cancelImg': '" + cancelImage + "',"

                ' Folder, FileExt, FileDesc and SizeLimit are placed inside single quotes; an
                ' unset one becomes '' because VB concatenation treats a Nothing string as empty.
                Dim uploadScript As String = uploadVarsScript + _
                                    "'folder': '" + Folder + "'," + _
                                    "'script': '" + uploadHandler + "'," + _
                                    "'fileExt': '" + FileExt + "'," + _
                                    "'fileDesc': '" + FileDesc + "'," + _
                                    "'sizeLimit': '" + SizeLimit + "'," + _
                                    "'scriptData': " + GenerateScriptData() + ","

                ' 'multi' is fixed at true. The handler options name the functions registered
                ' above as a script block under a key that includes ClientID, so each instance
                ' refers only to its own functions.
                Dim initUploadScript As String = uploadScript & _
                                                 "'buttonText': '" & ButtonText & "'," & _
                                                 "'multi': true," & _
                                                 "'auto': " & Auto.ToString.ToLower & "," & _
                                                 "'width': " & Width.ToString & "," & _
                                                 "'height': " & Height.ToString & "," & _
                                                 "'onSelect': onSelect" & ClientID & "," & _
                                                 "'onComplete': onComplete" & ClientID & "," & _
                                                 "'onAllComplete': onAllComplete" & ClientID & "," & _
                                                 "'onError': onUploadError" & ClientID & "," & _
                                                 "'onProgress': onProgress" & ClientID & _
                                                 "});" & _
                                                 "}; "

                ' This only defines the init function; Page_Load never calls it, and Reload
                ' registers the call.
                ScriptManager.RegisterStartupScript(Page, GetType(Page), "InitLoadVars" + ClientID, initUploadScript, True)

                ' The "get Flash Player" message comes from the ManageContent resource file, with
                ' a built-in English link when the entry is missing or empty.
                Dim FlashLink As String = Utils.GetModuleResource(ResolveUrl("../../App_LocalResources/ManageContent.ascx.resx"), "getflashplayer")
                If String.IsNullOrEmpty(FlashLink) Then
                    FlashLink = "<a href=""http://www.macromedia.com/go/getflashplayer"">Get the Flash Player</a> to see this player."
                End If
                ' Published as the $getflashplayer global inside its own script tags, since the
                ' registration below does not add them.
                Dim getFlashPlayerScript As String = vbCrLf & "<script language=""javascript"" type=""text/javascript"">var $getflashplayer = '" & FlashLink & "';</script>" & vbCrLf

                'Registra o Script de ativação
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "DotNetNuke-getflashplayer", getFlashPlayerScript)

            Catch exc As Exception 'Module failed to load
                ' Any failure while building the scripts is reported through the module exception
                ' handling instead of breaking the page.
                ProcessModuleLoadException(Me, exc)
            End Try
        End Sub

#End Region

    End Class

End Namespace
