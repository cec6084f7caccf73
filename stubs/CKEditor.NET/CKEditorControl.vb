' Stand-in for the CKEditor.NET server control (not served by any registry): renders a textarea and starts
' CKEditor 4 on it, again after each UpdatePanel partial postback; Text comes back from the posted value.
Imports System.Collections.Specialized
Imports System.Web.Script.Serialization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace CKEditor.NET
  ''' <summary>
  ''' In this stub the configuration carries only toolbar. The CKEditor.NET configuration class
  ''' exposes many more editor settings.
  ''' </summary>
  Public Class CKEditorConfig
    Public toolbar As Object
  End Class

  Public Class CKEditorControl
    Inherits WebControl
    Implements IPostBackDataHandler

    Public Property BasePath As String = "~/ckeditor"
    Public Property ExtraPlugins As String = ""
    Public Property Text As String = ""
    Public ReadOnly Property config As New CKEditorConfig

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
      MyBase.OnPreRender(e)
      Dim json As New JavaScriptSerializer()
      If config.toolbar IsNot Nothing Then ViewState("toolbar") = json.Serialize(config.toolbar)
      Dim settings As String = "{versionCheck:false,height:" & json.Serialize(Height.ToString()) & ",extraPlugins:" & json.Serialize(ExtraPlugins)
      If ViewState("toolbar") IsNot Nothing Then settings &= ",toolbar:" & ViewState("toolbar")
      settings &= "}"
      Dim id As String = json.Serialize(ClientID)
      ScriptManager.RegisterClientScriptInclude(Me, GetType(CKEditorControl), "ckeditor", ResolveUrl(BasePath.TrimEnd("/"c) & "/ckeditor.js"))
      ScriptManager.RegisterOnSubmitStatement(Me, GetType(CKEditorControl), "ckeditorUpdate",
        "if (window.CKEDITOR) { for (var name in CKEDITOR.instances) { CKEDITOR.instances[name].updateElement(); } }")
      ScriptManager.RegisterStartupScript(Me, GetType(CKEditorControl), ClientID,
        "if (CKEDITOR.instances[" & id & "]) { CKEDITOR.instances[" & id & "].destroy(true); } CKEDITOR.replace(" & id & ", " & settings & ");", True)
    End Sub

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
      writer.AddAttribute(HtmlTextWriterAttribute.Id, ClientID)
      writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
      If CssClass <> "" Then writer.AddAttribute(HtmlTextWriterAttribute.Class, CssClass)
      writer.RenderBeginTag(HtmlTextWriterTag.Textarea)
      writer.Write(vbLf)
      writer.WriteEncodedText(Text)
      writer.RenderEndTag()
    End Sub

    Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
      Text = postCollection(postDataKey)
      Return False
    End Function

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub
  End Class
End Namespace
