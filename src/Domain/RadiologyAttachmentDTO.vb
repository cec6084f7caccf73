Namespace Cylaza.Sysatro.CAS.Domain
  ''' <summary>One image attached to a result.</summary>
  Public Class RadiologyAttachmentDTO
    Public Property PdCode As String
    Public Property Ptno As String
    Public Property BmcSlno As String
    Public Property FileName As String
  End Class
End Namespace
