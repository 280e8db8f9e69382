' Builds the Sort context menu for the contract lists, which holds a pair of sort commands for the
' current column, fixed start-date and end-date sort pairs, and a Link toggle.
' setCurrentColumnInfo records which column and contract property the menu refers to and renames
' the current-column pair to match. setVisible decides which of the fixed commands appear. The
' Link command's pressed state is flipped by its own click handler and read back through linked,
' while linkable controls whether it can be clicked at all. getContractListColumnHeadingDocument
' separately returns a freshly built XML description of the contract list's columns.
Imports System.Windows.Forms

Public Class classCmWbContractsSort
    Inherits libCommon.classWbContextMenu

    'private vars bound to public property which links the event to the c1command object: Changes to the c1commands will fire these events
    WithEvents cmndContractSortThisColumnAscending As New C1.Win.C1Command.C1Command
    ''' <summary>
    ''' Each WithEvents field starts as a New command that the constructor then replaces with the
    ''' command returned by Add. When a WithEvents variable is reassigned, VB moves its Handles
    ''' bindings to the new object, so the Click handler below ends up attached to the Link command
    ''' actually placed in the menu, not the discarded initial instance.
    ''' </summary>
    WithEvents cmndContractSortThisColumnDescending As New C1.Win.C1Command.C1Command
    ''' <summary>
    ''' The four date-sort commands are plain private fields with no event wiring here. Within this
    ''' class they are assigned in the constructor and touched only by setVisible to show or hide
    ''' them.
    ''' </summary>
    Private cmndContractSortStartDateAscending As C1.Win.C1Command.C1Command
    Private cmndContractSortStartDateDescending As C1.Win.C1Command.C1Command
    Private cmndContractSortEndDateAscending As C1.Win.C1Command.C1Command
    Private cmndContractSortEndDateDescending As C1.Win.C1Command.C1Command
    WithEvents cmndContractSortLink As New C1.Win.C1Command.C1Command
    ''' <summary>
    ''' These public fields describe the column most recently passed to setCurrentColumnInfo, and
    ''' are written only there in this class. The class itself never reads them back, so they stay
    ''' at their defaults (0 and Nothing) until that method is first called.
    ''' </summary>
    Public columnIndex As Integer
    Public contractPropertyTitle As String
    Public contractPropertySource As String
    Public contractPropertyName As String
    ''' <summary>
    ''' This is the backing field for linkable. Write through the property rather than to this field
    ''' directly, because only the property setter also updates the Link command's Enabled state.
    ''' </summary>
    Private _linkable As Boolean


    ''' <summary>
    ''' This reports the Link toggle by reading the command's Pressed flag directly. The click
    ''' handler below is what flips that flag, so no separate Boolean is kept in step with it.
    ''' </summary>
    ReadOnly Property linked As Boolean
        Get
            Return cmndContractSortLink.Pressed
        End Get
    End Property


    ''' <summary>
    ''' Setting this property both stores the value and enables or disables the Link command, so the
    ''' menu item always matches the stored flag. Reading it returns the stored flag and does not
    ''' inspect the command.
    ''' </summary>
    Property linkable As Boolean
        Get
            Return _linkable
        End Get
        Set(value As Boolean)
            _linkable = value
            cmndContractSortLink.Enabled = _linkable
        End Set
    End Property


    ''' <summary>
    ''' The optional command holder is passed straight to the base menu constructor along with the
    ''' menu name. All commands are then created through the inherited Add, and the returned objects
    ''' are stored in the fields above.
    ''' </summary>
    Public Sub New(Optional ch As C1.Win.C1Command.C1CommandHolder = Nothing)
        MyBase.New("cmContractsSort", ch)

        Me.cm.SideCaption.Text = "Sort"
        ' The two current-column commands are created with the placeholder caption "This column"
        ' and tooltip "Sort by:". setCurrentColumnInfo overwrites both the caption and the tooltip
        ' for the column in use.
        cmndContractSortThisColumnAscending = Me.Add("cmndContractSortThisColumnAscending", "", "This column", "Sort by:", False, My.Resources.Resources.svgSortAscending)
        cmndContractSortThisColumnDescending = Me.Add("cmndContractSortThisColumnDescending", "", "This column", "Sort by:", False, My.Resources.Resources.svgSortDescending)
        cmndContractSortStartDateAscending = Me.Add("cmndContractSortStartDateAscending", "", "Contract start date", "Sort by:Contract start date ascending", True, My.Resources.Resources.svgSortAscending)
        cmndContractSortStartDateDescending = Me.Add("cmndContractSortStartDateDescending", "", "Contract start date", "Sort by:Contract start date descending", False, My.Resources.Resources.svgSortDescending)
        cmndContractSortEndDateAscending = Me.Add("cmndContractSortEndDateAscending", "", "Contract end date", "Sort by:Contract end date ascending", True, My.Resources.Resources.svgSortAscending)
        cmndContractSortEndDateDescending = Me.Add("cmndContractSortEndDateDescending", "", "Contract end date", "Sort by:Contract end date descending", False, My.Resources.Resources.svgSortDescending)
        cmndContractSortLink = Me.Add("cmndContractSortLink", "", "Link", "Link sorting of in progress and completed contracts", True, My.Resources.Resources.svgLink)
    End Sub

    ''' <summary>
    ''' This copies the column description into the public fields and renames the current-column
    ''' sort pair. For example, a title of "Start Date" with tooltip text "Sort by:Start Date" gives
    ''' the captions "Start Date ascending" and "Start Date descending", and the matching tooltips
    ''' "Sort by:Start Date ascending" and "Sort by:Start Date descending".
    ''' </summary>
    Public Sub setCurrentColumnInfo(columnIndex As Integer, contractPropertyTitle As String, contractPropertySource As String, contractPropertyName As String, linkable As Boolean, ToolTipText As String)
        Me.columnIndex = columnIndex
        Me.contractPropertyTitle = contractPropertyTitle
        Me.contractPropertySource = contractPropertySource
        Me.contractPropertyName = contractPropertyName
        ' This assigns through the property rather than the backing field, so the Link command's
        ' Enabled state is updated in the same call.
        Me.linkable = linkable
        cmndContractSortThisColumnAscending.Text = contractPropertyTitle & " ascending"
        cmndContractSortThisColumnAscending.ToolTipText = ToolTipText & " ascending"
        cmndContractSortThisColumnDescending.Text = contractPropertyTitle & " descending"
        cmndContractSortThisColumnDescending.ToolTipText = ToolTipText & " descending"
    End Sub

    ''' <summary>
    ''' This controls only the fixed date-sort commands and the Link command. The two current-column
    ''' commands are never hidden or shown here.
    ''' </summary>
    Public Sub setVisible(visible As Boolean, Optional isCompletedContracts As Boolean = False)
        cmndContractSortStartDateAscending.Visible = visible
        cmndContractSortStartDateDescending.Visible = visible
        ' The end-date pair appears only when visible and isCompletedContracts are both True. When
        ' visible is False, all five commands are hidden. When visible is True and
        ' isCompletedContracts is False, the start-date pair and Link show but the end-date pair
        ' stays hidden.
        cmndContractSortEndDateAscending.Visible = If(Not visible, False, isCompletedContracts)
        cmndContractSortEndDateDescending.Visible = If(Not visible, False, isCompletedContracts)
        cmndContractSortLink.Visible = visible
    End Sub


    ''' <summary>
    ''' Each click inverts Pressed, so the Link command behaves as a toggle. The linked property
    ''' reads back the current state.
    ''' </summary>
    Private Sub cmndContractSortLink_Click(sender As Object, e As C1.Win.C1Command.ClickEventArgs) Handles cmndContractSortLink.Click
        cmndContractSortLink.Pressed = Not cmndContractSortLink.Pressed
    End Sub


    ''' <summary>
    ''' The document is rebuilt on every call, so a caller can modify the returned XDocument without
    ''' affecting later calls.
    ''' </summary>
    Friend Function getContractListColumnHeadingDocument() As Xml.Linq.XDocument
        ' The layout is an XML declaration, a comment, then a root "schedules" element containing
        ' one "contractList" element. Its title, columnCount and footers attributes are followed
        ' by one "column" element per list column. Each column carries its order, source, id,
        ' name, header text, definition text, header and value alignment, wsValueType (text, date,
        ' currency or binary), columnType and footer. Every attribute value is a string literal,
        ' including the numbers and "false".
        Return New System.Xml.Linq.XDocument(
            New System.Xml.Linq.XDeclaration("1.0", "utf-8", Nothing),
            New System.Xml.Linq.XComment(" Generated by PeerZone v2.015 Beta "),
            New XElement(System.Xml.Linq.XName.Get("schedules", ""),
                New XElement(System.Xml.Linq.XName.Get("contractList", ""),
                    New XAttribute(System.Xml.Linq.XName.Get("title", ""), "Input contracts"),
                    New XAttribute(System.Xml.Linq.XName.Get("columnCount", ""), "8"),
                    New XAttribute(System.Xml.Linq.XName.Get("footers", ""), "false"),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "0"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "wip_ContractNumber"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "wip:ContractNumber"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Contract Number"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "Contract Identifier used by the filer. This can be a string value."),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "text"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "1"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "wip_ContractName"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "wip:ContractName"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Contract Name"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "Name of the contract."),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "text"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "2"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "app_contractAwardDate"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "app:contractAwardDate"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Award Date"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "The date recognized as when the contract was awarded"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "date"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                     ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "3"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "wip_ContractStartDate"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "wip:ContractStartDate"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Start Date"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "The date recognized as when the contract was started"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "date"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "4"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "wip_ContractEndDate"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "wip:ContractEndDate"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "End Date"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "The date recognized as when the contract was completed"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "date"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomLeft"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "5"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "app_originalContractAmount"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "app:originalContractAmount"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Original Contract Amount"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "The original value of the contract before any changes or extras"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "default"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "currency"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomRight"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "5"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "app_originalEstimatedGrossProfit"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "app:originalEstimatedGrossProfit"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Original Estimated Gross_Profit or Fee"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "The original estimated gross profit or fee for the contract before any changes or extras"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "default"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "currency"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomRight"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "6"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "wip_ContractBondedFlag"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "wip:ContractBondedFlag"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Bonded"),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "Is the contract bonded?"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "default"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "binary"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomRight"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    ),
                    New XElement(System.Xml.Linq.XName.Get("column", ""),
                        New XAttribute(System.Xml.Linq.XName.Get("order", ""), "7"),
                        New XAttribute(System.Xml.Linq.XName.Get("source", ""), "contract"),
                        New XAttribute(System.Xml.Linq.XName.Get("id", ""), "wip_MiscellaneousContractsFlag"),
                        New XAttribute(System.Xml.Linq.XName.Get("name", ""), "MiscellaneousContractsFlag"),
                        New XAttribute(System.Xml.Linq.XName.Get("header", ""), "Misc."),
                        New XAttribute(System.Xml.Linq.XName.Get("definition", ""), "Are the values of this contract a combination of several small contracts?"),
                        New XAttribute(System.Xml.Linq.XName.Get("headerAlignment", ""), "default"),
                        New XAttribute(System.Xml.Linq.XName.Get("wsValueType", ""), "binary"),
                        New XAttribute(System.Xml.Linq.XName.Get("columnType", ""), "edit"),
                        New XAttribute(System.Xml.Linq.XName.Get("valueAlignment", ""), "bottomRight"),
                        New XAttribute(System.Xml.Linq.XName.Get("footer", ""), "Blank")
                    )
                )
            )
        )
    End Function



End Class
