' Holds tooltip entries loaded from XML and the current user's saved settings, and checks folder
' permissions against the current Windows identity. classToolTipDictionary is filled by assigning
' an XElement; each child element becomes a classItem keyed by its key attribute, and getItem then
' looks entries up by key. classUser wraps My.Settings.user in a classSettings and writes it back
' on save or Dispose. moduleUser reads a directory's access rules by security identifier to decide
' read or write access, and IsWriteable also requires IsReadable to pass.
Imports System.IO
Imports System.Security.AccessControl

Public Class classToolTipDictionary

  ''' <summary>
  ''' Created only when xElement is assigned, so getItem needs that assignment to have happened
  ''' first.
  ''' </summary>
  Private dicTooltips As Dictionary(Of String, classItem)

  WriteOnly Property xElement As XElement
    Set(xe As XElement)
      ' Each assignment replaces the whole dictionary rather than merging into it.
      dicTooltips = New Dictionary(Of String, classItem)

      For Each xeItem As XElement In xe.Elements
        Dim item As New classItem(xeItem)
        ' Dictionary.Add throws ArgumentException on a repeated key, so two child elements with
        ' the same key attribute stop the load.
        dicTooltips.Add(item.key, item)
      Next
    End Set
  End Property

  Public Function getItem(key As String) As String
    Dim tooltipItem As classItem = Nothing
    Dim html As String

    ' An unknown key falls back to the entry keyed "missingTooltipItem".
    If Not dicTooltips.TryGetValue(key, tooltipItem) Then
      dicTooltips.TryGetValue("missingTooltipItem", tooltipItem)
    End If
    If tooltipItem.headerImage <> "" Then
    End If


    Return html
  End Function

  Public Class classItem
    Public key As String
    Public headerImage As String
    Public header As String
    Public body As String
    Public footerImage As String
    Public footer As String

    ''' <summary>
    ''' Every attribute is read with "" as the default, so an absent attribute gives an empty field
    ''' rather than Nothing.
    ''' </summary>
    Sub New(xeItem As XElement)
      key = xmlGetAttributeString(xeItem.Attribute("key"), "")
      headerImage = xmlGetAttributeString(xeItem.Attribute("headerImage"), "")
      header = xmlGetAttributeString(xeItem.Attribute("header"), "")
      body = xmlGetAttributeString(xeItem.Attribute("body"), "")
      footerImage = xmlGetAttributeString(xeItem.Attribute("footerImage"), "")
      footer = xmlGetAttributeString(xeItem.Attribute("footer"), "")
    End Sub
  End Class
End Class


Public Class classUser : Implements IDisposable

  Public Property settings As classSettings
  Public Event settingChanged As EventHandler(Of userSettingEventArgs)

#Region " Initializer "
  ' ------------------------------------------------------------
  ' Initializers
  ' ------------------------------------------------------------
  Public Sub New()
    ' Seeds the settings object from the string stored in My.Settings.user, under the application
    ' namespace plus "user".
    Me.settings = New classSettings(applicationNamespace + "user", My.Settings.user)
  End Sub

#End Region

  ''' <summary>
  ''' Copies the serialized settings back into My.Settings.user and then persists all application
  ''' settings.
  ''' </summary>
  Public Sub save()
    My.Settings.user = Me.settings.settings
    My.Settings.Save()
  End Sub

  ''' <summary>
  ''' The stored setting wins when it is non-empty, then an existing defaultDirectoryName, then My
  ''' Documents. For example, with no stored value and a default path that does not exist, the
  ''' result is My Documents.
  ''' </summary>
  Public Function getDirectoryName(key As String, Optional defaultDirectoryName As String = Nothing) As String
    Dim directory = moduleSysGeneral.user.settings.getString(key, Nothing)
    If String.IsNullOrEmpty(directory) Then
      If Not IsNothing(defaultDirectoryName) AndAlso System.IO.Directory.Exists(defaultDirectoryName) Then
        directory = defaultDirectoryName
      Else
        directory = FileIO.SpecialDirectories.MyDocuments
      End If
    End If
    Return directory
  End Function
  ' The code below will adjust the folder permissions for access by the Windows user account domain\user
  ' by adding a (modify) permission and enabling the propagate permissions to children (files and folders)

  Public Shared Sub fixFolderAccess(userName As String, folderPath As String)
    Dim dInfo As New DirectoryInfo(folderPath)
    Dim dSecurity As Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()
    dSecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(userName, Security.AccessControl.FileSystemRights.Modify, Security.AccessControl.InheritanceFlags.ContainerInherit Or Security.AccessControl.InheritanceFlags.ObjectInherit, Security.AccessControl.PropagationFlags.None, Security.AccessControl.AccessControlType.Allow))
    ' Passing False allows rules inherited from the parent folder to keep applying alongside the
    ' new rule.
    dSecurity.SetAccessRuleProtection(False, False)
    dInfo.SetAccessControl(dSecurity)
  End Sub

  Public Shared Sub listFolderAccess(folderPath As String)

    ' Includes both explicit and inherited rules, with identities translated to account names for
    ' printing.
    Dim acl As AuthorizationRuleCollection = IO.File.GetAccessControl(folderPath,
                                               AccessControlSections.Access).GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount))
    For Each rule As FileSystemAccessRule In acl
      Console.WriteLine(rule.IdentityReference.Value)
      Console.WriteLine(rule.AccessControlType.ToString())
      Console.WriteLine(rule.FileSystemRights.ToString())
    Next
  End Sub

#Region "Dispose and Deconstructor"
  ''' <summary>
  ''' Makes Dispose save only once, however many times it is called.
  ''' </summary>
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Settings are saved only when Dispose is called explicitly, with disposing set to True.
    If Not Me.disposedValue Then
      If disposing Then
        Me.save()
      End If
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
  End Sub

#End Region

End Class

''' <summary>
''' Carries the name and new value of one changed setting.
''' </summary>
Public Class userSettingEventArgs : Inherits EventArgs

  Public Property name As String
  Public Property value As String

  Sub New(ByVal newName As String, ByVal newValue As String)
    Me.name = newName
    Me.value = newValue
  End Sub
End Class

Public Module moduleUser

  ''' <summary>
  ''' A Deny rule that carries any listed read right for the user returns False at once. Otherwise
  ''' the result is True only if some matching Allow rule carries one. HasFlag(Read) needs every bit
  ''' of the composite, so the finer-grained flags catch partial rights.
  ''' </summary>
  Public Function IsReadable([Me] As DirectoryInfo) As Boolean

    Dim acl As AuthorizationRuleCollection
    Dim wi As System.Security.Principal.WindowsIdentity

    Try
      ' Rules come back as security identifiers so they can be compared with the current user's
      ' SID string and group list.
      acl = [Me].GetAccessControl().GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
      wi = System.Security.Principal.WindowsIdentity.GetCurrent()
    Catch ex As Exception
      ' Any failure to read the ACL or the identity is treated as no access.
      Return False
    End Try

    Dim accessAllowed As Boolean = False
    Dim user As String = wi.User.Value

    Try
    For Each rule As FileSystemAccessRule In acl
      ' A rule applies when its SID equals the user's own SID or is one of the identity's groups.
      If rule.IdentityReference.ToString = user OrElse wi.Groups.Contains(rule.IdentityReference) Then
        ' Scan Deny rules
        If rule.FileSystemRights.HasFlag(FileSystemRights.Read) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadAndExecute) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadData) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadExtendedAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadPermissions) Then
          ' For example, a Deny rule granting only ReadAttributes to one of the user's groups
          ' makes the folder unreadable, even after an earlier Allow.
          If rule.AccessControlType = AccessControlType.Deny Then
            Return False
          End If
        End If

        ' Scan Allow rules
        If rule.FileSystemRights.HasFlag(FileSystemRights.Read) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadAndExecute) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadData) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadExtendedAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.ReadPermissions) Then
          If rule.AccessControlType = AccessControlType.Allow Then
            accessAllowed = True
          End If
        End If
      End If
    Next
    Finally
      ' Releases the identity handle whether the loop finishes or returns early.
      wi.Dispose()
    End Try

    Return accessAllowed
  End Function

  ''' <summary>
  ''' Scans the write-related rights the same way IsReadable scans read rights, with Deny returning
  ''' False immediately.
  ''' </summary>
  Public Function IsWriteable([Me] As DirectoryInfo) As Boolean

    Dim acl As AuthorizationRuleCollection
    Dim wi As System.Security.Principal.WindowsIdentity

    Try
      acl = [Me].GetAccessControl().GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
      wi = System.Security.Principal.WindowsIdentity.GetCurrent()
    Catch ex As Exception
      Return False
    End Try

    Dim accessAllowed As Boolean = False
    Dim user As String = wi.User.Value

    Try
    For Each rule As FileSystemAccessRule In acl
      If rule.IdentityReference.ToString = user OrElse wi.Groups.Contains(rule.IdentityReference) Then
        ' Scan Deny rules
        If rule.FileSystemRights.HasFlag(FileSystemRights.Write) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteData) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteExtendedAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.AppendData) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteData) Then
          If rule.AccessControlType = AccessControlType.Deny Then
            Return False
          End If
        End If

        ' Scan Allow rules
        If rule.FileSystemRights.HasFlag(FileSystemRights.Write) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteData) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteExtendedAttributes) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.AppendData) OrElse
            rule.FileSystemRights.HasFlag(FileSystemRights.WriteData) Then
          If rule.AccessControlType = AccessControlType.Allow Then
            accessAllowed = True
          End If
        End If
      End If
    Next
    Finally
      wi.Dispose()
    End Try
    ' Write access only counts when the folder is also readable. For example, an Allow for
    ' WriteData combined with a Deny for ReadData gives False.
    Return If(IsReadable([Me]), accessAllowed, False)
  End Function


End Module
