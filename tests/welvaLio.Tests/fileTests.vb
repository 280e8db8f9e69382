Imports System.IO
Imports libCommon
Imports libInstance
Imports libInstance.classInstanceFileHelper

' The file jobs of the application menu (New, Open, Save, Save As, Close through
' classInstanceFileHelper): the instance document written to its file and read back as Open reads it,
' the namespace check of classInstance.tryGet, and the "save changes?" prompt of querySaveModifiedFile.
Public Class fileTests

    <Fact>
    Public Sub demoInstanceSavedAndOpenedKeepsEntityPeriodsAndContracts()
        Dim instance = demoInstance()
        Dim contact = Function(id As String, guid As String, parentGuid As String) New classEntity.classEntityContactPersonnel(instance.entity, Nothing) With {.id = id, .guid = guid, .parentGuid = parentGuid, .ContactPersonnelName = id & " name", .contactPersonType = enumDeiContactPersonType.LegalContactMember}
        instance.entity.contacts.AddRange({contact("Ann", "g1", ""), contact("Bob", "g2", "g1")})
        instance.fileName = Path.GetTempFileName()
        instance.save()
        Assert.False(instance.hasChanged)

        ' Open: the file's document, then tryGet.
        Dim opened As classInstance = Nothing
        Assert.True(classInstance.tryGet(opened, XDocument.Load(instance.fileName)))
        Assert.False(opened.hasChanged)
        Assert.Equal("Example Contractor, Inc.", opened.entity.EntityRegistrantName.ToString)
        Assert.Equal({#12/31/2018#, #12/31/2019#, #12/31/2020#}, {"era_0", "era_1", "era_2"}.Select(Function(id) opened.eras.getEra(id).endDate.Value))
        Assert.Equal(34, opened.contracts.dicContracts.Count)
        Dim ww = opened.contracts.getContractsInProgress(opened.eras.getEra("era_2"), False, Date.MinValue, Date.MinValue).Single(Function(c) c.ContractNumber = "WW-0011")
        Assert.Equal(1640927D, ww.contractCostsIncurredToDateAdjusted)
        ' the contacts, as a tree
        Dim ann = opened.entity.setContacts(opened.entity.xElement.Element(applicationNamespace + "contacts")).Single
        Assert.Equal({"Ann", "Ann name", "Bob"}, {ann.id, ann.ContactPersonnelName, ann.children.Single.id})
        Assert.Equal(enumDeiContactPersonType.LegalContactMember, ann.contactPersonType)
    End Sub

    <Fact>
    Public Sub documentOfAnotherNamespaceIsRefused()
        initializeProgramGlobals()
        Dim opened As classInstance = Nothing
        ' tryGet's error prompt offers Retry and Cancel; Cancel gives up.
        answerNextPrompt("Cancel")
        Assert.False(classInstance.tryGet(opened, XDocument.Parse("<contractorFile xmlns='http://example.com/other'/>")))
        Assert.Null(opened)
    End Sub

    <Fact>
    Public Sub savePromptAnswersLeadWhereQuerySaveModifiedFileSays()
        Dim instance = demoInstance()
        instance.fileName = Path.GetTempFileName()
        instance.save()
        ' Nothing changed: no prompt.
        Assert.True(querySaveModifiedFile(instance))

        ' A contract changed: Cancel keeps the instance open and unsaved ...
        Dim era2 = instance.eras.getEra("era_2")
        instance.contracts.getContractsInProgress(era2, False, Date.MinValue, Date.MinValue).First.ContractCostsIncurredToDate += 5000D
        Assert.True(instance.hasChanged)
        Dim saved = File.ReadAllText(instance.fileName)
        answerNextPrompt("Cancel")
        Assert.False(querySaveModifiedFile(instance))
        ' ... No lets it go unsaved ...
        answerNextPrompt("No")
        Assert.True(querySaveModifiedFile(instance))
        Assert.True(instance.hasChanged)
        Assert.Equal(saved, File.ReadAllText(instance.fileName))
        ' ... and Yes saves it to its file.
        answerNextPrompt("Yes")
        Assert.True(querySaveModifiedFile(instance))
        Assert.False(instance.hasChanged)
        Assert.NotEqual(saved, File.ReadAllText(instance.fileName))
    End Sub

    ''' <summary>
    ''' Clicks the button with this text on the next modal prompt, as the user would, once the
    ''' prompt's loop runs the timer.
    ''' </summary>
    Private Shared Sub answerNextPrompt(buttonText As String)
        whenShown(Function(f) f.Modal, Sub(prompt) prompt.Controls.OfType(Of Button).Single(Function(b) b.Text = buttonText).PerformClick())
    End Sub

End Class
