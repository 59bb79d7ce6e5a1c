' Saves a System, with its header, pages and their icons, tags and signalations, as one XML
' document, and rebuilds a System from such a file. On save, SerializeSystem fills an empty
' XmlDocument and hands each icon, tag and signalation to its own writer. Every field becomes a
' child element whose text is made by CreateData, and icons and tags also get a Type attribute. On
' load, each reader receives an element's OuterXml, parses it again and matches its children by
' name; the typed icon and tag readers first run their base reader on the same fragment. Icons are
' linked to tags only after the whole file has been read.
Option Explicit On

Imports CalvoRix.Client.Access.Security
Imports CalvoRix.Client.SystemStructure
Imports CalvoRix.Common.Network
Imports System.Xml
Imports CalvoRix.Lib
Imports System.Collections.Specialized

Namespace Client.Serializer

    ''' <summary>
    ''' Converts a System, with its pages, icons, tags and signalations, to and from one XML
    ''' document. Every element name comes from the constants below, and each type is identified by
    ''' the Type attribute of its element.
    ''' </summary>
    Public Class XmlSystemSerializer

#Region "Struttura"

        ''' <summary>
        ''' These strings are the on-disk format. Saved files are read back by exact name, so
        ''' renaming a value makes older files silently lose that field.
        ''' </summary>
        Friend Const XMLSHOWHMISTATUSBAR As String = "ShowHMIStatusBar"
        ''' <summary>
        ''' Written by SerializeSystem after TelephoneNumber as upper-case TRUE or FALSE, and read
        ''' only when Deep is True, so a shallow load leaves both HMI flags as the new System
        ''' starts.
        ''' </summary>
        Friend Const XMLSHOWHMITOOLBAR As String = "ShowHMIToolBar"

        ''' <summary>
        ''' Root element name. SerializeSystem makes it the single document element, and
        ''' DeserializeRoot passes on only a top-level element with exactly this case-sensitive
        ''' name.
        ''' </summary>
        Friend Const XMLSYSTEMDELIMITER As String = "System"
        Friend Const XMLTEMPLATEDELIMITER As String = "Template"

        'Comune a Tag/Page/Icon/Templates
        Friend Const XMLNAME As String = "Name"

        ''' <summary>
        ''' PID tag loop-time element. The writer stores TLoop after CInt, so the text is always an
        ''' integer, which the reader's Double.Parse accepts under any culture.
        ''' </summary>
        Friend Const XMLTLOOP As String = "Tloop"
        Friend Const XMLPAGEADAPTSIZE As String = "AdaptSize"
        Friend Const XMLTELEPHONENUMBER As String = "TelephoneNumber"
        ''' <summary>
        ''' Des is the description element of the system and of each page, icon and tag. Data logger
        ''' channels use the separate literals Des1 to Des5, so their remarks never collide with it.
        ''' </summary>
        Friend Const XMLDESCRIPTION As String = "Des"

        ''' <summary>
        ''' Container of the Tag elements, a direct child of System. DeserializeSystem passes its
        ''' OuterXml to DeserializeTags only during a deep load.
        ''' </summary>
        Friend Const XMLTAGS As String = "Tags"
        ''' <summary>
        ''' Name of each tag element inside Tags. DeserializeTags ignores children with any other
        ''' name.
        ''' </summary>
        Friend Const XMLTAG As String = "Tag"
        ''' <summary>
        ''' The OPC flag and the OPC item name are common tag fields, so DeserializeTag reads them
        ''' whatever the tag class.
        ''' </summary>
        Friend Const XMLTAGISOPCITEM As String = "isOPCItem"
        Friend Const XMLTAGOPCITEM As String = "OPCItem"
        ''' <summary>
        ''' Written by the PIDTag and RegOnOffTag blocks of SerializeTag only when the flag is True,
        ''' and read back by DeserializePIDTag and DeserializeRegOnOffTag.
        ''' </summary>
        Friend Const XMLCOMPENSATION As String = "Compensation"
        ''' <summary>
        ''' Sgn is one element name for the Signed flag of numeric, PID, compensator and RegOnOff
        ''' tags; each reader sets the Signed property of its own class.
        ''' </summary>
        Friend Const XMLSIGNED As String = "Sgn"
        ''' <summary>
        ''' Written by the PIDTag block and again by the EXPRegOnOffTag block, and read by
        ''' DeserializePIDTag and DeserializeEXPRegOnOffTag.
        ''' </summary>
        Friend Const XMLSPSIDE As String = "SPSide"
        ''' <summary>
        ''' Y2B is written and read for PID tags alone, and only when its flag is True.
        ''' </summary>
        Friend Const XMLY2BYTE As String = "Y2B"
        ''' <summary>
        ''' LH, like Sgn, is shared by numeric, PID, compensator and RegOnOff tags and is written
        ''' only when True.
        ''' </summary>
        Friend Const XMLLH As String = "LH"

        ''' <summary>
        ''' Container of the Signalation elements under System. It is always written, even when it
        ''' ends up empty.
        ''' </summary>
        Friend Const XMLSIGNALATIONS As String = "Signalations"
        Friend Const XMLSIGNALATION As String = "Signalation"

        ''' <summary>
        ''' Address is the one child a Signalation element always has; Alarm and Re are optional.
        ''' </summary>
        Friend Const XMLADDRESS As String = "Address"
        ''' <summary>
        ''' ASMS and AEMAIL carry a tag's SMSAllarm and EmailAllarm flags. DeserializeTag trims and
        ''' upper-cases the text and compares it with TRUE.
        ''' </summary>
        Friend Const XMLSMSNOTIFY As String = "ASMS"
        Friend Const XMLEMAILNOTIFY As String = "AEMAIL"

        ''' <summary>
        ''' Alarm serves two classes: a tag's Allarm flag and a Signalation's Alarm flag. Both
        ''' writers emit it only when the flag is True.
        ''' </summary>
        Friend Const XMLALARM As String = "Alarm"
        ''' <summary>
        ''' UPD holds a tag's UpdateEvery as decimal text and is written for every tag.
        ''' </summary>
        Friend Const XMLUPDATEEVERY As String = "UPD"
        ''' <summary>
        ''' THAL belongs to digital tags and holds ThrowAllarm.
        ''' </summary>
        Friend Const XMLTHROWALLARM As String = "THAL"

        ''' <summary>
        ''' Event text of the whole system. It is left out when empty and read only during a deep
        ''' load.
        ''' </summary>
        Friend Const XMLEVENTLOADSYSTEM As String = "onLoadSystem"

        ''' <summary>
        ''' Left-click handler text of an icon, omitted when empty. An absent element leaves
        ''' EventLeftClick as the new icon starts.
        ''' </summary>
        Friend Const XMLEVENTLEFTCLICK As String = "onLeftClick"
        ''' <summary>
        ''' The element is written and read with exactly this text, so it must stay as is to match
        ''' files already saved.
        ''' </summary>
        Friend Const XMLEVENTRIGTHCLICK As String = "onRigthClick"

        Friend Const XMLTREND As String = "Tr"


        ''' <summary>
        ''' Both constants share the text "ModifyAutoMan", so PID and RegOnOff icons store the flag
        ''' under one element name; changing one alone would stop older files of that icon type from
        ''' loading the flag.
        ''' </summary>
        Friend Const XMLPIDMODIFYAUTOMAN As String = "ModifyAutoMan"
        Friend Const XMLREGONOFFMODIFYAUTOMAN As String = "ModifyAutoMan"


        ''' <summary>
        ''' Written for PID icons only, in both states. RegOnOff icons carry ModifyAutoMan but not
        ''' this element.
        ''' </summary>
        Friend Const XMLPIDPARAMETERSSIMPLIFIED As String = "ParametersSimplified"

        ''' <summary>
        ''' Re marks a tag or a signalation. Tags write it in both states, while signalations write
        ''' it only when True.
        ''' </summary>
        Friend Const XMLREPORT As String = "Re"

        'Analog
        Friend Const XMLUM As String = "UM"
        Friend Const XMLISPOINTER As String = "ISPOINTER"
        ''' <summary>
        ''' ISDateTime belongs to data logger tags and is written as True or False.
        ''' </summary>
        Friend Const XMLISDATETIME As String = "ISDateTime"
        ''' <summary>
        ''' Size and SamplingTime are data logger integers. An icon's width and height use W and H
        ''' instead.
        ''' </summary>
        Friend Const XMLSIZE As String = "Size"
        Friend Const XMLSAMPLINGTIME As String = "SamplingTime"

        ''' <summary>
        ''' Digits, Format, MinV and MaxV are written for analog, PID, compensator and RegOnOff
        ''' icons under the same names. MinV and MaxV also hold a numeric tag's range.
        ''' </summary>
        Friend Const XMLDIGITS As String = "Digits"
        Friend Const XMLFORMAT As String = "Format"
        Friend Const XMLMINVALUE As String = "MinV"
        Friend Const XMLMAXVALUE As String = "MaxV"

        ''' <summary>
        ''' The 2-suffixed names hold a compensator icon's output settings. UM2 and Format2 are also
        ''' the channel 2 element names of a data logger tag, which is read by a different method.
        ''' </summary>
        Friend Const XMLUM2 As String = "UM2"
        Friend Const XMLDIGITS2 As String = "Digits2"
        Friend Const XMLFORMAT2 As String = "Format2"
        ''' <summary>
        ''' The output range is spelled MinValue2 and MaxValue2, while the input range is MinV and
        ''' MaxV; each reader matches its own spelling exactly.
        ''' </summary>
        Friend Const XMLMINVALUE2 As String = "MinValue2"
        Friend Const XMLMAXVALUE2 As String = "MaxValue2"

        'Slide 
        Friend Const XMLTEXTVISIBLE As String = "TextVisible"


        'Digital
        Friend Const XMLINVERSELOGIC As String = "InverseLogic"


        'Page
        Friend Const XMLCLOSEWHENOPEN As String = "CloseWhenOpen"
        ''' <summary>
        ''' Visible holds a page's RunTimeVisible flag and is always written as True or False.
        ''' </summary>
        Friend Const XMLRUNTIMEVISIBLE = "Visible"

        ''' <summary>
        ''' PSWR appears on pages and on tags. Both readers trim and upper-case the text before
        ''' comparing it with TRUE.
        ''' </summary>
        Friend Const XMLPASSWORDREQUIRED As String = "PSWR"
        ''' <summary>
        ''' LLev carries a page's LevelOfLogin and a tag's LoginModifyLevel, both as the integer of
        ''' a LevelOfSecurity value.
        ''' </summary>
        Friend Const XMLLOGINLEVEL As String = "LLev"

        'Tag type
        Friend Const XMLTAGTYPEFORMULA As String = "Formula"
        ''' <summary>
        ''' Clock and time tag types add no elements of their own; the Type value alone decides
        ''' which class DeserializeTags creates.
        ''' </summary>
        Friend Const XMLTAGTYPEPICCLOCK As String = "PICClock"
        Friend Const XMLTAGTYPEEXPCLOCK As String = "EXPClock"
        Friend Const XMLTAGTYPEPICTIMECLOCK As String = "PICTimeClock"
        Friend Const XMLTAGTYPEEXPTIMECLOCK As String = "EXPTimeClock"
        Friend Const XMLTAGTYPECLOCK As String = "Clock"
        Friend Const XMLTAGTYPEPICPIDTAG As String = "PICPID"
        Friend Const XMLTAGTYPEEXPPIDTAG As String = "EXPPID"
        Friend Const XMLTAGTYPEEXPREGONOFFTAG As String = "EXPRegOnOff"
        Friend Const XMLTAGTYPEDATALOGGER As String = "DataLogger"
        Friend Const XMLTAGTYPEPICONOFFPROGRAM As String = "PICOnOffProgram"
        Friend Const XMLTAGTYPEEXPONOFFPROGRAM As String = "EXPOnOffProgram"

        Friend Const XMLTAGTYPEONOFFPROGRAM As String = "OnOffProgram"

        ''' <summary>
        ''' Work and program buffer addresses are special-tag fields, stored as hex text made by
        ''' BinaryConverter.DecToHex with 5 as its second argument.
        ''' </summary>
        Friend Const XMLWORKBUFFERADDRESS As String = "WorkBufferAddress"
        Friend Const XMLPROGRAMBUFFERADDRESS As String = "ProgramBufferAddress"

        ''' <summary>
        ''' Ten bit numbers of a special tag. Each is stored as decimal text and read into the
        ''' BitNumber property with the same suffix.
        ''' </summary>
        Friend Const XMLBITNUMBER1 As String = "BitNumber1"
        Friend Const XMLBITNUMBER2 As String = "BitNumber2"
        Friend Const XMLBITNUMBER3 As String = "BitNumber3"
        Friend Const XMLBITNUMBER4 As String = "BitNumber4"
        Friend Const XMLBITNUMBER5 As String = "BitNumber5"
        Friend Const XMLBITNUMBER6 As String = "BitNumber6"
        Friend Const XMLBITNUMBER7 As String = "BitNumber7"
        Friend Const XMLBITNUMBER8 As String = "BitNumber8"
        Friend Const XMLBITNUMBER9 As String = "BitNumber9"
        Friend Const XMLBITNUMBER10 As String = "BitNumber10"

        ''' <summary>
        ''' Ten buffer addresses, written in this order by the SpecialTag block and matched by name,
        ''' in any order, by DeserializeSpecialTag.
        ''' </summary>
        Friend Const XMLBUFFER1ADDRESS As String = "Buffer1Address"
        Friend Const XMLBUFFER2ADDRESS As String = "Buffer2Address"
        Friend Const XMLBUFFER3ADDRESS As String = "Buffer3Address"
        Friend Const XMLBUFFER4ADDRESS As String = "Buffer4Address"
        Friend Const XMLBUFFER5ADDRESS As String = "Buffer5Address"
        Friend Const XMLBUFFER6ADDRESS As String = "Buffer6Address"
        Friend Const XMLBUFFER7ADDRESS As String = "Buffer7Address"
        Friend Const XMLBUFFER8ADDRESS As String = "Buffer8Address"
        Friend Const XMLBUFFER9ADDRESS As String = "Buffer9Address"
        Friend Const XMLBUFFER10ADDRESS As String = "Buffer10Address"

        ''' <summary>
        ''' Wr holds a tag's WriteTag flag and is always written as True or False.
        ''' </summary>
        Friend Const XMLWRITETAG As String = "Wr"

        ''' <summary>
        ''' Type value of a NumericTag. A FormulaTag passes the NumericTag test too, and the later
        ''' FormulaTag block replaces this value with Formula.
        ''' </summary>
        Friend Const XMLTAGTYPENUMERIC As String = "Numeric"
        ''' <summary>
        ''' Same text as XMLICONTYPEDIGITAL. Tag types and icon types are compared in different
        ''' readers, so the shared text causes no confusion.
        ''' </summary>
        Friend Const XMLTAGTYPEDIGITAL As String = "Digital"

        ''' <summary>
        ''' Type value of PICCompensatorTag, with the same text as the compensator icon type.
        ''' </summary>
        Friend Const XMLTAGTYPEPICCOMPENSATOR As String = "Compensator"

        ''' <summary>
        ''' Type value of PICRegOnOffTag, with the same text as XMLICONTYPEREGONOFF; the two are
        ''' compared in separate readers.
        ''' </summary>
        Friend Const XMLTAGTYPEPICREGONOFFTAG As String = "RegOnOff"

        Friend Const XMLTAGTYPEEXPCOMPENSATOR As String = "EXPCompensator"

        'condizioni generali
        Friend Const XMLBIT As String = "Bit"

        ''' <summary>
        ''' Rot holds Icon.Rotation as the number of its RotateFlipType value.
        ''' </summary>
        Friend Const XMLROTATION As String = "Rot"

        ''' <summary>
        ''' Element name with the same text as XMLTAGTYPEFORMULA. One is a child element and the
        ''' other a Type attribute value, and the readers look for them in different places, so they
        ''' do not clash.
        ''' </summary>
        Friend Const XMLFORMULA As String = "Formula"
        ''' <summary>
        ''' Tracks holds a data logger tag's track count as decimal text.
        ''' </summary>
        Friend Const XMLTRACKS As String = "Tracks"
        ''' <summary>
        ''' OutFormula is written and read for compensator tags only.
        ''' </summary>
        Friend Const XMLOUTFORMULA As String = "OutFormula"
        Friend Const XMLINVERSEFORMULA As String = "InverseFormula"
        ''' <summary>
        ''' The four threshold elements are written by the NumericTag block, so FormulaTag objects
        ''' get them too.
        ''' </summary>
        Friend Const XMLWARNINGTHRESHOLDMINVALUE As String = "WTHRmin"
        Friend Const XMLWARNINGTHRESHOLDMAXVALUE As String = "WTHRmax"
        Friend Const XMLALLARMTHRESHOLDMINVALUE As String = "ATHRmin"
        Friend Const XMLALLARMTHRESHOLDMAXVALUE As String = "ATHRmax"

        ''' <summary>
        ''' Source is written only when the tag has one, and it is read back through Source.Parse.
        ''' </summary>
        Friend Const XMLSOURCE As String = "Source"

        'Pages
        Friend Const XMLPAGES As String = "Pages"
        ''' <summary>
        ''' Each Page element holds its header fields followed by one Icons container.
        ''' </summary>
        Friend Const XMLPAGE As String = "Page"
        ''' <summary>
        ''' Img is the background image path of a page or an icon. The two image paths of a digital
        ''' icon use TImg and FImg instead.
        ''' </summary>
        Friend Const XMLBACKGROUNDIMAGE As String = "Img"
        Friend Const XMLICONS As String = "Icons"
        Friend Const XMLICON As String = "Icon"
        ''' <summary>
        ''' TBk holds TrasparentBackground as Boolean.ToString text, True or False.
        ''' </summary>
        Friend Const XMLTRASPARENTBACKGROUND As String = "TBk"

        ''' <summary>
        ''' SizeMode is only written for StretchImage, with XMLSIZEMODESTRETCH as its value.
        ''' </summary>
        Friend Const XMLSIZEMODE As String = "SizeMode" 'value= StretchImage

        Friend Const XMLSIZEMODESTRETCH As String = "Stretch"
        ''' <summary>
        ''' TImg and FImg are the two image paths of a digital icon.
        ''' </summary>
        Friend Const XMLTRUEIMAGE As String = "TImg"
        Friend Const XMLFALSEIMAGE As String = "FImg"
        ''' <summary>
        ''' TrueText and FalseText are written as a pair or not at all.
        ''' </summary>
        Friend Const XMLTRUETEXT As String = "TrueText"
        Friend Const XMLFALSETEXT As String = "FalseText"
        ''' <summary>
        ''' Group holds an icon's group text and is written even when empty.
        ''' </summary>
        Friend Const XMLGROUP As String = "Group"

        ''' <summary>
        ''' Mode holds an OnOffProgramTag's ProgramMode as its integer value.
        ''' </summary>
        Friend Const XMLMODE As String = "Mode"
        ''' <summary>
        ''' Type names the attribute that identifies an icon or tag class. PID and RegOnOff tags
        ''' also use it for a child element that holds their subtype number.
        ''' </summary>
        Friend Const XMLTYPE As String = "Type"

        'IconType
        Friend Const XMLICONTYPEGENERIC As String = "Generic"
        ''' <summary>
        ''' Type values of icons. DeserializeIcons compares the first attribute of each Icon element
        ''' with these strings and creates the matching class.
        ''' </summary>
        Friend Const XMLICONTYPEPID As String = "PID"
        ''' <summary>
        ''' Same text as XMLTAGTYPECLOCK; only the icon reader compares against this constant.
        ''' </summary>
        Friend Const XMLICONTYPECLOCK As String = "Clock"
        Friend Const XMLICONTYPEONOFFPROGRAM As String = "OnOffProgram"

        Friend Const XMLICONTYPEANALOG As String = "Analog"
        ''' <summary>
        ''' Slide gets its own value although SlideIcon is read through the analog reader.
        ''' SerializeIcon overwrites Analog with it, so the reader can tell the two apart.
        ''' </summary>
        Friend Const XMLICONTYPESLIDE As String = "Slide"
        Friend Const XMLICONTYPEREGONOFF As String = "RegOnOff"
        Friend Const XMLICONTYPECOMPENSATOR As String = "Compensator"


        ''' <summary>
        ''' Modulo icons add PlcCode and Channel to the common icon fields.
        ''' </summary>
        Friend Const XMLICONTYPEMODULO As String = "ModuloIcon"
        ''' <summary>
        ''' Data logger icons are written with only the common fields and this Type value.
        ''' </summary>
        Friend Const XMLICONTYPEDATALOGGER As String = "DataLoggerIcon"
        '/IconType

        Friend Const XMLTEXTX As String = "TextX"
        ''' <summary>
        ''' TextX and TextY hold the text position of a TextIcon as integers.
        ''' </summary>
        Friend Const XMLTEXTY As String = "TextY"
        Friend Const XMLICONTYPEDIGITAL As String = "Digital"
        Friend Const XMLBLOCKDELIMITER As String = "Icon"

        ''' <summary>
        ''' SrcTags wraps one SrcTag element for each source tag name of an icon.
        ''' </summary>
        Friend Const XMLSOURCETAGS As String = "SrcTags"
        Friend Const XMLSOURCETAG As String = "SrcTag"
        ''' <summary>
        ''' X, Y, W and H are decimal integers read with Integer.Parse, so text that is not a whole
        ''' number stops the load.
        ''' </summary>
        Friend Const XMLX As String = "X"
        Friend Const XMLY As String = "Y"
        Friend Const XMLWIDTH As String = "W"
        Friend Const XMLHEIGHT As String = "H"

        'Font
        Friend Const XMLFONTNAME As String = "FName"
        ''' <summary>
        ''' Font name, size and style are read into locals and combined into one new Font after all
        ''' of the icon's elements have been read.
        ''' </summary>
        Friend Const XMLFONTSIZE As String = "FSz"
        Friend Const XMLFONTSTYLE As String = "FStyle"

        ''' <summary>
        ''' These texts equal the FontStyle enum names, so Font.Style.ToString of a single style
        ''' matches one of them exactly.
        ''' </summary>
        Friend Const XMLFONTSTYLEREGULAR As String = "Regular"
        Friend Const XMLFONTSTYLEBOLD As String = "Bold"
        Friend Const XMLFONTSTYLEITALIC As String = "Italic"
        Friend Const XMLFONTSTYLEUL As String = "Underline"

        ''' <summary>
        ''' Colours are stored as eight hex digits in AARRGGBB order.
        ''' </summary>
        Friend Const XMLFOREGROUNDCOLOR As String = "FGCol"
        Friend Const XMLBACKGROUNDCOLOR As String = "BGCol"
        Friend Const XMLBORDCOLOR As String = "BDCol"
        Friend Const XMLTextCOLOR As String = "TxtCol"
        ''' <summary>
        ''' BlackPLCList is a system header field written after TelephoneNumber, so a shallow load
        ''' of a file written here stops before reaching it.
        ''' </summary>
        Friend Const XMLBLACKLIST As String = "BlackPLCList"

        'Generic

        Friend Const XMLBORD As String = "Bord"
        ''' <summary>
        ''' Sel holds Icon.Selectable; on load it is upper-cased but not trimmed.
        ''' </summary>
        Friend Const XMLICONSELECTABLE As String = "Sel"
        ''' <summary>
        ''' ASRes is written for pages only, always as True or False.
        ''' </summary>
        Friend Const XMLADAPTTOSCREENRESOLUTION As String = "ASRes"

        'Modulo
        Friend Const XMLPLCCODE As String = "PlcCode"
        ''' <summary>
        ''' PlcCode and Channel are written with CStr and parsed back with Integer.Parse.
        ''' </summary>
        Friend Const XMLCHANNEL As String = "Channel"

#End Region

#Region "Serialize"

        ''' <summary>
        ''' Writes the System as an indented UTF-8 XML document to the stream. Neither the writer
        ''' nor the stream is closed here, so the caller owns the stream and disposes it.
        ''' </summary>
        Public Sub Serialize(ByRef filestream As Global.System.IO.FileStream, ByVal System As CalvoRix.Client.SystemStructure.System)
            ' The whole document is built in memory first and written to the stream in one Save
            ' call.
            Dim xmlDocument As New XmlDocument
            ' SerializeSystem appends the System element to this still empty document.
            XmlSystemSerializer.SerializeSystem(xmlDocument, System)
            ' The writer sits directly on the caller's stream, so output starts at the stream's
            ' current position.
            Dim xmlWriter As New XmlTextWriter(filestream, Global.System.Text.Encoding.UTF8)
            ' The True argument writes the declaration with standalone="yes". The document holds
            ' no declaration node of its own.
            xmlWriter.WriteStartDocument(True)
            ' Formatting set after WriteStartDocument still applies to every element that Save
            ' writes afterwards.
            xmlWriter.Formatting = Formatting.Indented
            ' Two spaces per nesting level.
            xmlWriter.Indentation = 2
            ' Double quotes around attribute values, such as the Type of icons and tags.
            xmlWriter.QuoteChar = ControlChars.Quote
            ' Save sends every node of the document through the writer configured above.
            xmlDocument.Save(xmlWriter)
        End Sub

        ''' <summary>
        ''' Builds the System element with header fields first, then Pages, Tags and Signalations.
        ''' The reader does not depend on the order of these sections, except for the shallow-load
        ''' stop at TelephoneNumber.
        ''' </summary>
        Friend Shared Function SerializeSystem(ByRef xmldocument As XmlDocument, ByVal System As CalvoRix.Client.SystemStructure.System) As XmlNode
            Dim Root As XmlNode = xmldocument.CreateElement(XMLSYSTEMDELIMITER)
            ' An XmlDocument takes only one document element, and a second AppendChild of one
            ' throws InvalidOperationException, so the document passed in must be empty.
            xmldocument.AppendChild(Root)
            ' Node is reused: each field element is created, stored here and appended before the
            ' next one is made.
            Dim Node As XmlNode

            ' Name and Des must stay ahead of TelephoneNumber, because a shallow load reads only
            ' what precedes TelephoneNumber.
            Node = CreateData(xmldocument, XMLNAME, System.Name)
            Root.AppendChild(Node)

            Node = CreateData(xmldocument, XMLDESCRIPTION, System.Description)
            Root.AppendChild(Node)

            Node = CreateData(xmldocument, XMLTELEPHONENUMBER, System.TelephoneNumber)
            Root.AppendChild(Node)

            ' Written as "TRUE"/"FALSE" while pages and tags use "True"/"False". Every reader
            ' upper-cases before comparing, so both forms load.
            Node = CreateData(xmldocument, XMLSHOWHMITOOLBAR, CStr(IIf(System.ShowHMIToolBar, "TRUE", "FALSE")))
            Root.AppendChild(Node)

            Node = CreateData(xmldocument, XMLSHOWHMISTATUSBAR, CStr(IIf(System.ShowHMIStatusBar, "TRUE", "FALSE")))
            Root.AppendChild(Node)

            Node = CreateData(xmldocument, XMLBLACKLIST, System.BlackPLCList)
            Root.AppendChild(Node)

            ' In Visual Basic a Nothing string compares equal to "", so both an empty and an unset
            ' event leave the element out.
            If System.EventLoadSystem <> "" Then
                Node = CreateData(xmldocument, XMLEVENTLOADSYSTEM, System.EventLoadSystem)
                Root.AppendChild(Node)
            End If

            ' Pages are written in collection order, and DeserializePages adds them back in file
            ' order, so page order survives a round trip.
            Dim Page As Page
            Dim PagesNode As XmlNode = xmldocument.CreateElement(XMLPAGES)
            Root.AppendChild(PagesNode)

            Dim PageNode As XmlNode
            Dim IconsNode As XmlNode
            For Each Page In System.Pages
                ' A new Page element for each page, filled with header fields before its Icons
                ' container is added.
                PageNode = xmldocument.CreateElement(XMLPAGE)

                Node = CreateData(xmldocument, XMLNAME, Page.Name)
                PageNode.AppendChild(Node)

                Node = CreateData(xmldocument, XMLDESCRIPTION, Page.Description)
                PageNode.AppendChild(Node)

                Node = CreateData(xmldocument, XMLBACKGROUNDIMAGE, Page.BackgroundImageURL)
                PageNode.AppendChild(Node)

                ' The security level is stored as its enum number and cast back on load, so
                ' renumbering LevelOfSecurity changes the meaning of saved files.
                Node = CreateData(xmldocument, XMLLOGINLEVEL, CInt(Page.LevelOfLogin).ToString)
                PageNode.AppendChild(Node)
                ' PSWR, ASRes, CloseWhenOpen and Visible are all written in both states, so a
                ' reload sets each of them whatever the new Page starts with.
                If Page.PasswordRequired = True Then
                    Node = CreateData(xmldocument, XMLPASSWORDREQUIRED, "True")
                    PageNode.AppendChild(Node)
                Else
                    Node = CreateData(xmldocument, XMLPASSWORDREQUIRED, "False")
                    PageNode.AppendChild(Node)
                End If

                ' Written only when True. The reader also sets only True, so when the element is
                ' absent the page keeps the value it starts with.
                If Page.AdaptSize = True Then
                    Node = CreateData(xmldocument, XMLPAGEADAPTSIZE, "True")
                    PageNode.AppendChild(Node)
                End If

                If Page.AdaptToScreenResolution = True Then
                    Node = CreateData(xmldocument, XMLADAPTTOSCREENRESOLUTION, "True")
                    PageNode.AppendChild(Node)
                Else
                    Node = CreateData(xmldocument, XMLADAPTTOSCREENRESOLUTION, "False")
                    PageNode.AppendChild(Node)
                End If

                If Page.CloseWhenOpen = True Then
                    Node = CreateData(xmldocument, XMLCLOSEWHENOPEN, "True")
                    PageNode.AppendChild(Node)
                Else
                    Node = CreateData(xmldocument, XMLCLOSEWHENOPEN, "False")
                    PageNode.AppendChild(Node)
                End If

                If Page.RunTimeVisible = True Then
                    Node = CreateData(xmldocument, XMLRUNTIMEVISIBLE, "True")
                    PageNode.AppendChild(Node)
                Else
                    Node = CreateData(xmldocument, XMLRUNTIMEVISIBLE, "False")
                    PageNode.AppendChild(Node)
                End If

                ' The page is attached before its Icons element is filled. The DOM is live, so
                ' icons appended later still end up inside it.
                PagesNode.AppendChild(PageNode)
                ' The Icons container is appended even for a page with no icons, so the reader
                ' then assigns a new, empty Icons collection to that page.
                Dim IconNode As XmlNode
                IconsNode = xmldocument.CreateElement(XMLICONS)
                PageNode.AppendChild(IconsNode)
                For Each Icon As Icon In Page.Icons
                    ' SerializeIcon chooses the Type attribute from the runtime class of the icon.
                    IconNode = XmlSystemSerializer.SerializeIcon(xmldocument, Icon)
                    IconsNode.AppendChild(IconNode)
                Next
            Next

            Dim Tag As Tag

            ' Tags follow Pages in the file and are written in collection order.
            Dim TagsNode As XmlNode = xmldocument.CreateElement(XMLTAGS)
            Root.AppendChild(TagsNode)
            Dim TagNode As XmlNode
            For Each Tag In System.Tags
                TagNode = XmlSystemSerializer.SerializeTag(xmldocument, Tag)
                TagsNode.AppendChild(TagNode)
            Next

            Dim Signalation As Signalation
            Dim signalationNode As XmlNode

            ' The Signalations container is written even when every entry is skipped below.
            Dim signalationsNode As XmlNode = xmldocument.CreateElement(XMLSIGNALATIONS)
            Root.AppendChild(signalationsNode)

            For Each Signalation In System.Signalations
                ' Signalations whose address is blank after trimming are not saved. Trim is called
                ' on Address, so Address must be set.
                If Signalation.Address.Trim <> "" Then
                    signalationNode = XmlSystemSerializer.SerializeSignalation(xmldocument, Signalation)
                    signalationsNode.AppendChild(signalationNode)
                End If
            Next

            ' Root is returned already attached to the document.
            Return Root
        End Function

        ''' <summary>
        ''' Writes one Icon element: common fields first, then the TextIcon fields, then the fields
        ''' of each matching icon class, and the Type attribute last. The element is returned
        ''' unattached, and SerializeSystem appends it to the page's Icons.
        ''' </summary>
        Friend Shared Function SerializeIcon(ByRef xmldocument As XmlDocument, ByVal Icon As Icon) As XmlNode
            Dim node As XmlNode
            ' Holds the Type attribute chosen by the TypeOf blocks further down.
            Dim attribute As XmlAttribute = Nothing
            ' This literal must equal XMLICON, the name DeserializeIcons matches when reading
            ' icons back.
            Dim Icon_s As XmlNode = xmldocument.CreateElement("Icon")

            Dim SourceTagsNode As XmlNode

            Dim Value As XmlNode = CreateData(xmldocument, XMLNAME, Icon.Name)
            Icon_s.AppendChild(Value)

            Value = CreateData(xmldocument, XMLDESCRIPTION, Icon.Description)
            Icon_s.AppendChild(Value)

            ' SrcTags is appended in every case, and stays empty when the icon has no source tags.
            SourceTagsNode = xmldocument.CreateElement(XMLSOURCETAGS)
            Icon_s.AppendChild(SourceTagsNode)
            ' Source tags are written in collection order and read back in the same order;
            ' duplicates are kept.
            For itag = 0 To Icon.SourceTags.Count - 1
                Value = CreateData(xmldocument, XMLSOURCETAG, Icon.SourceTags.Item(itag))
                SourceTagsNode.AppendChild(Value)
            Next
            ' A click handler is written only when non-empty. A Nothing string compares equal to
            ' empty in Visual Basic, so it is skipped too.
            If Icon.EventLeftClick <> "" Then
                Value = CreateData(xmldocument, XMLEVENTLEFTCLICK, Icon.EventLeftClick)
                Icon_s.AppendChild(Value)
            End If
            If Icon.EventRigthClick <> "" Then
                Value = CreateData(xmldocument, XMLEVENTRIGTHCLICK, Icon.EventRigthClick)
                Icon_s.AppendChild(Value)
            End If
            ' Location is stored as two integer elements, X then Y.
            Value = CreateData(xmldocument, XMLX, Icon.Location.X.ToString)
            Icon_s.AppendChild(Value)
            Value = CreateData(xmldocument, XMLY, Icon.Location.Y.ToString)
            Icon_s.AppendChild(Value)

            Value = CreateData(xmldocument, XMLBACKGROUNDIMAGE, Icon.BackgroundImageURL)
            Icon_s.AppendChild(Value)
            ' Boolean.ToString writes True or False, and the reader upper-cases the text before
            ' comparing.
            Value = CreateData(xmldocument, XMLTRASPARENTBACKGROUND, Icon.TrasparentBackground.ToString)
            Icon_s.AppendChild(Value)
            Value = CreateData(xmldocument, XMLICONSELECTABLE, Icon.Selectable.ToString)
            Icon_s.AppendChild(Value)
            ' Rotation is stored as the integer of its RotateFlipType value and cast back on load.
            Value = CreateData(xmldocument, XMLROTATION, CInt(Icon.Rotation).ToString)
            Icon_s.AppendChild(Value)
            Value = CreateData(xmldocument, XMLBORD, Icon.Bord.ToString)
            Icon_s.AppendChild(Value)

            Value = CreateData(xmldocument, XMLFONTNAME, Icon.Font.Name)
            Icon_s.AppendChild(Value)
            ' Single.ToString here follows the current culture: a size of 8.25 is written as "8,25"
            ' under a comma-decimal culture. The load takes a comma or a point as the decimal
            ' separator, so the file opens under any culture.
            Value = CreateData(xmldocument, XMLFONTSIZE, Icon.Font.Size.ToString)
            Icon_s.AppendChild(Value)
            ' Font.Style.ToString gives the enum name, such as "Bold". A combined style is written
            ' as "Bold, Italic", which the reader splits on commas and joins back together.
            Value = CreateData(xmldocument, XMLFONTSTYLE, Icon.Font.Style.ToString)
            Icon_s.AppendChild(Value)
            ' Group is written even when empty.
            Value = CreateData(xmldocument, XMLGROUP, Icon.Group)
            Icon_s.AppendChild(Value)

            Dim Color As String
            'clore detta Foreground
            Color = String.Format("{0:X2}", Icon.ForegroundColor.A)
            Color += String.Format("{0:X2}", Icon.ForegroundColor.R)
            Color += String.Format("{0:X2}", Icon.ForegroundColor.G)
            Color += String.Format("{0:X2}", Icon.ForegroundColor.B)
            Value = CreateData(xmldocument, XMLFOREGROUNDCOLOR, Color)
            Icon_s.AppendChild(Value)
            'clore detta Background
            Color = String.Format("{0:X2}", Icon.BackGroundColor.A)
            Color += String.Format("{0:X2}", Icon.BackGroundColor.R)
            Color += String.Format("{0:X2}", Icon.BackGroundColor.G)
            Color += String.Format("{0:X2}", Icon.BackGroundColor.B)
            Value = CreateData(xmldocument, XMLBACKGROUNDCOLOR, Color)
            Icon_s.AppendChild(Value)
            'clore detta Bord
            Color = String.Format("{0:X2}", Icon.BordColor.A)
            Color += String.Format("{0:X2}", Icon.BordColor.R)
            Color += String.Format("{0:X2}", Icon.BordColor.G)
            Color += String.Format("{0:X2}", Icon.BordColor.B)
            Value = CreateData(xmldocument, XMLBORDCOLOR, Color)
            Icon_s.AppendChild(Value)

            ' Size.IsEmpty is True only when both width and height are 0. The reader starts from a
            ' 0x0 size, so leaving the elements out reloads the same size.
            If Not Icon.Size.IsEmpty Then
                Value = CreateData(xmldocument, XMLWIDTH, Icon.Size.Width.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLHEIGHT, Icon.Size.Height.ToString)
                Icon_s.AppendChild(Value)
            End If

            ' When the element is absent, the reader leaves the icon's SizeMode untouched; any
            ' text other than XMLSIZEMODESTRETCH loads as Normal.
            If Icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage Then
                Value = CreateData(xmldocument, XMLSIZEMODE, XMLSIZEMODESTRETCH)
                Icon_s.AppendChild(Value)
            End If

            ' The text position and text colour are written for TextIcon and for every class
            ' derived from it.
            If TypeOf Icon Is TextIcon Then
                Dim TextIcon As TextIcon = CType(Icon, TextIcon)
                Value = CreateData(xmldocument, XMLTEXTX, CType(Icon, TextIcon).TextLocation.X.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLTEXTY, CType(Icon, TextIcon).TextLocation.Y.ToString)
                Icon_s.AppendChild(Value)
                ' Text colour uses the same AARRGGBB encoding and is read back by
                ' DeserializeTextIcon.
                Color = String.Format("{0:X2}", TextIcon.ColorOfText.A)
                Color += String.Format("{0:X2}", TextIcon.ColorOfText.R)
                Color += String.Format("{0:X2}", TextIcon.ColorOfText.G)
                Color += String.Format("{0:X2}", TextIcon.ColorOfText.B)
                Value = CreateData(xmldocument, XMLTextCOLOR, Color)
                Icon_s.AppendChild(Value)
            End If

            ' Each TypeOf block below replaces attribute, so when an icon passes several tests the
            ' last matching block fixes the Type value. Elements added by earlier matching blocks
            ' stay in the node. Blocks for more specific icons must stay after the blocks of the
            ' icons they extend.
            If TypeOf Icon Is AnalogIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEANALOG

                ' Format and UM are written verbatim; Digits is integer text that the reader
                ' parses with Integer.Parse.
                Value = CreateData(xmldocument, XMLFORMAT, CType(Icon, AnalogIcon).Format)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLDIGITS, CType(Icon, AnalogIcon).Digits.ToString)
                Icon_s.AppendChild(Value)
                ' MinValue and MaxValue are written with the current culture and read back with
                ' either decimal separator, as the font size is.
                Value = CreateData(xmldocument, XMLMINVALUE, CType(Icon, AnalogIcon).MinValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMAXVALUE, CType(Icon, AnalogIcon).MaxValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLUM, CType(Icon, AnalogIcon).UM)
                Icon_s.AppendChild(Value)
            End If

            If TypeOf Icon Is SlideIcon Then
                ' This block does not create an attribute. It only changes the value of the one
                ' the AnalogIcon block just made, so it relies on every SlideIcon also passing the
                ' AnalogIcon test; for any other icon, attribute would still be Nothing here.
                attribute.Value = XMLICONTYPESLIDE
                ' TextVisible is written only when True. DeserializeSlideIcon sets False for other
                ' text, so an absent element leaves the flag as the new icon starts.
                If CType(Icon, SlideIcon).TextVisible Then
                    Value = CreateData(xmldocument, XMLTEXTVISIBLE, "True")
                    Icon_s.AppendChild(Value)
                End If
            End If

            If TypeOf Icon Is DigitalIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEDIGITAL

                ' Image paths are written verbatim; the reader strips CR and LF from both ends.
                Value = CreateData(xmldocument, XMLTRUEIMAGE, CType(Icon, DigitalIcon).TrueImage)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLFALSEIMAGE, CType(Icon, DigitalIcon).FalseImage)
                Icon_s.AppendChild(Value)
                ' The two texts are written only when both are non-empty. If just one is set,
                ' neither is saved, and both load as the icon's starting values.
                If Not CType(Icon, DigitalIcon).TrueText = "" And Not CType(Icon, DigitalIcon).FalseText = "" Then
                    Value = CreateData(xmldocument, XMLTRUETEXT, CType(Icon, DigitalIcon).TrueText)
                    Icon_s.AppendChild(Value)
                    Value = CreateData(xmldocument, XMLFALSETEXT, CType(Icon, DigitalIcon).FalseText)
                    Icon_s.AppendChild(Value)
                End If
                ' InverseLogic is written only when True. The reader does set False for an
                ' explicit other value, but an absent element leaves ZeroLogic as the icon starts.
                If CType(Icon, DigitalIcon).ZeroLogic Then
                    Value = CreateData(xmldocument, XMLINVERSELOGIC, "True")
                    Icon_s.AppendChild(Value)
                End If
            End If

            ' A generic icon adds no elements of its own, only its Type value.
            If TypeOf Icon Is GenericIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEGENERIC
            End If

            ' A clock icon adds no elements of its own; its text fields come from the TextIcon
            ' block above.
            If TypeOf Icon Is ClockIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPECLOCK
            End If

            If TypeOf Icon Is PIDIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEPID

                ' PID icons repeat the analog display elements under the same element names.
                Value = CreateData(xmldocument, XMLFORMAT, CType(Icon, PIDIcon).Format)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLDIGITS, CType(Icon, PIDIcon).Digits.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMINVALUE, CType(Icon, PIDIcon).MinValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMAXVALUE, CType(Icon, PIDIcon).MaxValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLUM, CType(Icon, PIDIcon).UM)
                Icon_s.AppendChild(Value)
                ' This flag is always written, True or False, so a reload always overwrites it
                ' rather than keeping the icon's starting value.
                If CType(Icon, PIDIcon).ParametersSimplified = True Then '23.05.2017 flag parametri semplificati
                    Value = CreateData(xmldocument, XMLPIDPARAMETERSSIMPLIFIED, "True")
                Else
                    Value = CreateData(xmldocument, XMLPIDPARAMETERSSIMPLIFIED, "False")
                End If
                Icon_s.AppendChild(Value)
                If CType(Icon, PIDIcon).ModifyAutoMan = True Then '23.05.2017 flag permessi utente per AUTO/MAN
                    Value = CreateData(xmldocument, XMLPIDMODIFYAUTOMAN, "True")
                Else
                    Value = CreateData(xmldocument, XMLPIDMODIFYAUTOMAN, "False")
                End If
                Icon_s.AppendChild(Value) '/23.05.2017

            End If

            If TypeOf Icon Is CompensatorIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPECOMPENSATOR

                ' Input side of the compensator, under the same names the analog icon uses.
                Value = CreateData(xmldocument, XMLFORMAT, CType(Icon, CompensatorIcon).Format)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLDIGITS, CType(Icon, CompensatorIcon).Digits.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMINVALUE, CType(Icon, CompensatorIcon).MinValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMAXVALUE, CType(Icon, CompensatorIcon).MaxValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLUM, CType(Icon, CompensatorIcon).UM)
                Icon_s.AppendChild(Value)

                ' The output side of the compensator uses the "2" element names, so its values do
                ' not collide with the input-side Format, Digits, MinV, MaxV and UM.
                Value = CreateData(xmldocument, XMLFORMAT2, CType(Icon, CompensatorIcon).OutFormat)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLDIGITS2, CType(Icon, CompensatorIcon).OutDigits.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMINVALUE2, CType(Icon, CompensatorIcon).OutMinValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMAXVALUE2, CType(Icon, CompensatorIcon).OutMaxValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLUM2, CType(Icon, CompensatorIcon).OutUM)
                Icon_s.AppendChild(Value)
            End If

            If TypeOf Icon Is RegOnOffIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEREGONOFF

                ' RegOnOff icons write the analog display elements, then InverseLogic and
                ' ModifyAutoMan.
                Value = CreateData(xmldocument, XMLFORMAT, CType(Icon, RegOnOffIcon).Format)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLDIGITS, CType(Icon, RegOnOffIcon).Digits.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMINVALUE, CType(Icon, RegOnOffIcon).MinValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMAXVALUE, CType(Icon, RegOnOffIcon).MaxValue.ToString)
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLUM, CType(Icon, RegOnOffIcon).UM)
                Icon_s.AppendChild(Value)
                ' InverseLogic is written only when ZeroLogic is True, the same rule as for
                ' digital icons.
                If CType(Icon, RegOnOffIcon).ZeroLogic Then
                    Value = CreateData(xmldocument, XMLINVERSELOGIC, "True")
                    Icon_s.AppendChild(Value)
                End If
                If CType(Icon, RegOnOffIcon).ModifyAutoMan = True Then '23.05.2017 flag permessi utente per AUTO/MAN
                    Value = CreateData(xmldocument, XMLREGONOFFMODIFYAUTOMAN, "True")
                Else
                    Value = CreateData(xmldocument, XMLREGONOFFMODIFYAUTOMAN, "False")
                End If
                Icon_s.AppendChild(Value) '/23.05.2017
            End If

            If TypeOf Icon Is OnOffProgramIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                ' The tag constant is used here for an icon type. It has the same text as
                ' XMLICONTYPEONOFFPROGRAM, which the reader matches, so the two must keep equal
                ' values.
                attribute.Value = XMLTAGTYPEONOFFPROGRAM
            End If


            If TypeOf Icon Is ModuloIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEMODULO
                ' CStr gives decimal text, which DeserializeModuloIcon parses back with
                ' Integer.Parse.
                Value = CreateData(xmldocument, XMLPLCCODE, CStr(CType(Icon, ModuloIcon).PLCCode))
                Icon_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLCHANNEL, CStr(CType(Icon, ModuloIcon).Channel))
                Icon_s.AppendChild(Value)
            End If

            ' Data logger icons carry only the common fields and their Type value.
            If TypeOf Icon Is DataLoggerIcon Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLICONTYPEDATALOGGER
            End If

            ' Exactly one Type attribute is appended per icon: the one left by the last matching
            ' block. Attributes created by earlier blocks and then replaced are discarded.
            Icon_s.Attributes.Append(attribute)
            Return Icon_s
        End Function

        ''' <summary>
        ''' Writes one Tag element. Common fields come first, then the fields of each matching tag
        ''' class, then the always-written flags, and the Type attribute last.
        ''' </summary>
        Friend Shared Function SerializeTag(ByRef xmldocument As XmlDocument, ByVal Tag As Tag) As XmlNode
            Dim node As XmlNode
            Dim attribute As XmlAttribute = Nothing
            Dim Tag_s As XmlNode = xmldocument.CreateElement(XMLTAG)

            Dim Value As XmlNode = CreateData(xmldocument, XMLNAME, Tag.Name)
            Tag_s.AppendChild(Value)

            Value = CreateData(xmldocument, XMLDESCRIPTION, Tag.Description)
            Tag_s.AppendChild(Value)

            ' LoginModifyLevel is stored as its LevelOfSecurity number, as a page's login level
            ' is.
            Value = CreateData(xmldocument, XMLLOGINLEVEL, CInt(Tag.LoginModifyLevel).ToString)
            Tag_s.AppendChild(Value)

            ' UpdateEvery is read back with Integer.Parse, so its text must be a whole number.
            Value = CreateData(xmldocument, XMLUPDATEEVERY, Tag.UpdateEvery.ToString)
            Tag_s.AppendChild(Value)

            ' OPCItem is written only together with the isOPCItem flag. The reader accepts either
            ' element alone.
            If Tag.IsOPCItem Then
                Value = CreateData(xmldocument, XMLTAGISOPCITEM, "True")
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLTAGOPCITEM, Tag.OPCItem)
                Tag_s.AppendChild(Value)
            End If

            ' Written with ToString and read back with Source.Parse, so the two must stay inverses
            ' of each other for a tag to keep its source.
            If Tag.Source IsNot Nothing Then
                Value = CreateData(xmldocument, XMLSOURCE, Tag.Source.ToString)
                Tag_s.AppendChild(Value)
            End If

            ' Allarm is written only when True. DeserializeTag sets False for any other text, but
            ' when the element is absent the flag stays as the new tag starts.
            If Tag.Allarm Then
                Value = CreateData(xmldocument, XMLALARM, "True")
                Tag_s.AppendChild(Value)
            End If

            ' As with icons, every matching block adds its elements but only the last one that
            ' creates an attribute decides the Type value. The PIDTag, RegOnOffTag,
            ' CompensatorTag, OnOffProgramTag and SpecialTag blocks add elements but no attribute,
            ' so a later, more specific block has to supply it.
            If TypeOf Tag Is NumericTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPENUMERIC

                ' Only the expression text is stored. The reader builds a new Formula from it, so
                ' any other state of the Formula object is not kept.
                If CType(Tag, NumericTag).Formula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLFORMULA, CType(Tag, NumericTag).Formula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, NumericTag).InvFormula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLINVERSEFORMULA, CType(Tag, NumericTag).InvFormula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                ' Flags such as Signed and LH are written only when True, and the reader only ever
                ' sets them to True. An absent element therefore leaves the flag as the new tag
                ' object holds it.
                If CType(Tag, NumericTag).Signed Then
                    Value = CreateData(xmldocument, XMLSIGNED, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, NumericTag).LH Then
                    Value = CreateData(xmldocument, XMLLH, "True")
                    Tag_s.AppendChild(Value)
                End If
                ' The four thresholds are read back with Integer.Parse. ToString must yield a
                ' whole number such as "40", because text like "40.5" throws FormatException on
                ' load.
                Value = CreateData(xmldocument, XMLWARNINGTHRESHOLDMINVALUE, CType(Tag, NumericTag).WarningThresholdMinValue.ToString)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLWARNINGTHRESHOLDMAXVALUE, CType(Tag, NumericTag).WarningThresholdMaxValue.ToString)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLALLARMTHRESHOLDMINVALUE, CType(Tag, NumericTag).AllarmThresholdMinValue.ToString)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLALLARMTHRESHOLDMAXVALUE, CType(Tag, NumericTag).AllarmThresholdMaxValue.ToString)
                Tag_s.AppendChild(Value)

                ' The range is written under the current culture. DeserializeNumericTag turns
                ' commas into points before parsing, so 12,5 and 12.5 both load as 12.5.
                Value = CreateData(xmldocument, XMLMINVALUE, CType(Tag, NumericTag).MinValue.ToString)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMAXVALUE, CType(Tag, NumericTag).MaxValue.ToString)
                Tag_s.AppendChild(Value)
            End If

            If TypeOf Tag Is FormulaTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEFORMULA

                ' This clears Source on the tag object being saved, not only in the file, so
                ' saving changes the in-memory system. When Source was set, it has already been
                ' written to the file above. The reader discards it again after loading a Formula
                ' tag.
                Tag.Source = Nothing
            End If

            If TypeOf Tag Is DigitalTag Then
                Dim DigitalTag As DigitalTag = CType(Tag, DigitalTag)
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEDIGITAL

                ' NumberOfBit is read back with Byte.Parse, so it must lie in 0 to 255.
                Value = CreateData(xmldocument, XMLBIT, DigitalTag.NumberOfBit.ToString)
                Tag_s.AppendChild(Value)
                ' ThrowAllarm is read back with Integer.Parse, so its ToString must give an
                ' integer; text such as "True" would fail to load.
                Value = CreateData(xmldocument, XMLTHROWALLARM, DigitalTag.ThrowAllarm.ToString)
                Tag_s.AppendChild(Value)
            End If

            ' Clock and time tags add no elements; each of these blocks only chooses the Type
            ' value.
            If TypeOf Tag Is PICClockTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICCLOCK
            End If
            If TypeOf Tag Is EXPClockTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEEXPCLOCK
            End If
            If TypeOf Tag Is PICTimeTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICTIMECLOCK
            End If

            ' A special tag writes twelve address elements and ten bit-number elements, all
            ' present whatever their values.
            If TypeOf Tag Is SpecialTag Then
                Dim specialtag As SpecialTag = CType(Tag, SpecialTag)

                ' Addresses are stored as hex text through BinaryConverter and read back with
                ' HexToDec.
                Value = CreateData(xmldocument, XMLWORKBUFFERADDRESS, BinaryConverter.DecToHex(specialtag.WorkBufferAddress, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLPROGRAMBUFFERADDRESS, BinaryConverter.DecToHex(specialtag.ProgramBufferAddress, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER1ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer1Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER2ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer2Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER3ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer3Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER4ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer4Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER5ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer5Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER6ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer6Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER7ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer7Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER8ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer8Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER9ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer9Address, 5))
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBUFFER10ADDRESS, BinaryConverter.DecToHex(specialtag.Buffer10Address, 5))
                Tag_s.AppendChild(Value)


                ' Bit numbers are read back with Byte.Parse, so they must lie in 0 to 255. A
                ' larger value throws OverflowException on load.
                Value = CreateData(xmldocument, XMLBITNUMBER1, specialtag.BitNumber1.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER2, specialtag.BitNumber2.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER3, specialtag.BitNumber3.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER4, specialtag.BitNumber4.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER5, specialtag.BitNumber5.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER6, specialtag.BitNumber6.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER7, specialtag.BitNumber7.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER8, specialtag.BitNumber8.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER9, specialtag.BitNumber9.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLBITNUMBER10, specialtag.BitNumber10.ToString)
                Tag_s.AppendChild(Value)

            End If

            ' Data logger tags write five channels, each with Formula, ISPOINTER, Format, UM,
            ' Type, Name and Des elements numbered 1 to 5, plus Tracks, ISDateTime, Size and
            ' SamplingTime.
            If TypeOf Tag Is DataLoggerTag Then
                Dim Logger As DataLoggerTag = CType(Tag, DataLoggerTag)

                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEDATALOGGER

                Value = CreateData(xmldocument, XMLTRACKS, Logger.Tracks.ToString)
                Tag_s.AppendChild(Value)

                ' Channel formulas are plain strings, unlike the Formula objects of numeric tags,
                ' and they are read back as strings.
                Value = CreateData(xmldocument, "Formula1", Logger.Formula1)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Formula2", Logger.Formula2)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Formula3", Logger.Formula3)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Formula4", Logger.Formula4)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Formula5", Logger.Formula5)
                Tag_s.AppendChild(Value)

                ' Each ISPOINTER flag is written in both states.
                If Logger.IsPointer1 Then
                    Value = CreateData(xmldocument, "ISPOINTER1", "True")
                Else
                    Value = CreateData(xmldocument, "ISPOINTER1", "False")
                End If
                Tag_s.AppendChild(Value)
                If Logger.IsPointer2 Then
                    Value = CreateData(xmldocument, "ISPOINTER2", "True")
                Else
                    Value = CreateData(xmldocument, "ISPOINTER2", "False")
                End If
                Tag_s.AppendChild(Value)
                If Logger.IsPointer3 Then
                    Value = CreateData(xmldocument, "ISPOINTER3", "True")
                Else
                    Value = CreateData(xmldocument, "ISPOINTER3", "False")
                End If
                Tag_s.AppendChild(Value)
                If Logger.IsPointer4 Then
                    Value = CreateData(xmldocument, "ISPOINTER4", "True")
                Else
                    Value = CreateData(xmldocument, "ISPOINTER4", "False")
                End If
                Tag_s.AppendChild(Value)
                If Logger.IsPointer5 Then
                    Value = CreateData(xmldocument, "ISPOINTER5", "True")
                Else
                    Value = CreateData(xmldocument, "ISPOINTER5", "False")
                End If
                Tag_s.AppendChild(Value)

                If Logger.IsDateTime Then
                    Value = CreateData(xmldocument, XMLISDATETIME, "True")
                Else
                    Value = CreateData(xmldocument, XMLISDATETIME, "False")
                End If
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLSIZE, Logger.Size.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, XMLSAMPLINGTIME, Logger.SamplingTime.ToString)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, "Format1", Logger.Format1)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Format2", Logger.Format2)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Format3", Logger.Format3)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Format4", Logger.Format4)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Format5", Logger.Format5)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, "UM1", Logger.EU1)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "UM2", Logger.EU2)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "UM3", Logger.EU3)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "UM4", Logger.EU4)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "UM5", Logger.EU5)
                Tag_s.AppendChild(Value)

                ' Type1 to Type5 hold channel text; their names differ from the Type attribute and
                ' from the Type child of PID and RegOnOff tags.
                Value = CreateData(xmldocument, "Type1", Logger.Type1)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Type2", Logger.Type2)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Type3", Logger.Type3)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Type4", Logger.Type4)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Type5", Logger.Type5)
                Tag_s.AppendChild(Value)

                Value = CreateData(xmldocument, "Name1", Logger.Name1)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Name2", Logger.Name2)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Name3", Logger.Name3)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Name4", Logger.Name4)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Name5", Logger.Name5)
                Tag_s.AppendChild(Value)

                ' The Remark properties are stored under Des1 to Des5.
                Value = CreateData(xmldocument, "Des1", Logger.Remark1)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Des2", Logger.Remark2)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Des3", Logger.Remark3)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Des4", Logger.Remark4)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, "Des5", Logger.Remark5)
                Tag_s.AppendChild(Value)
            End If

            If TypeOf Tag Is OnOffProgramTag Then
                ' The Bit element is shared with DigitalTag's NumberOfBit. Each reader interprets
                ' it for its own tag class, here as OutputBit.
                Value = CreateData(xmldocument, XMLBIT, CType(Tag, OnOffProgramTag).OutputBit.ToString)
                Tag_s.AppendChild(Value)
                Value = CreateData(xmldocument, XMLMODE, CInt(CType(Tag, OnOffProgramTag).Mode).ToString)
                Tag_s.AppendChild(Value)
                Dim ONOFFProgramTag As OnOffProgramTag = CType(Tag, OnOffProgramTag)
            End If

            ' The PIC and EXP subclasses only set the Type value; their fields come from the
            ' OnOffProgramTag and SpecialTag blocks above.
            If TypeOf Tag Is PICOnOffProgramTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICONOFFPROGRAM
            End If

            If TypeOf Tag Is EXPOnOffProgramTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEEXPONOFFPROGRAM
            End If

            If TypeOf Tag Is PIDTag Then
                ' This is a child element named Type holding the enum number. It is separate from
                ' the Type attribute that names the tag class, and the readers look for the two in
                ' different places.
                Value = CreateData(xmldocument, XMLTYPE, CInt(CType(Tag, PIDTag).Type).ToString)
                Tag_s.AppendChild(Value)

                ' CInt rounds to the nearest whole number, with halves going to the even one. If
                ' TLoop holds a fraction, 2.5 is written as "2" and 3.5 as "4", and the
                ' Double.Parse on load only ever sees the rounded value.
                Value = CreateData(xmldocument, XMLTLOOP, CInt(CType(Tag, PIDTag).TLoop).ToString)
                Tag_s.AppendChild(Value)
                ' PID formulas use the same element names as numeric tags.
                If CType(Tag, PIDTag).Formula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLFORMULA, CType(Tag, PIDTag).Formula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, PIDTag).InvFormula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLINVERSEFORMULA, CType(Tag, PIDTag).InvFormula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                ' Signed, SPSide, Y2B, LH and Compensation are each written only when True.
                If CType(Tag, PIDTag).Signed Then
                    Value = CreateData(xmldocument, XMLSIGNED, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, PIDTag).SPSide Then
                    Value = CreateData(xmldocument, XMLSPSIDE, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, PIDTag).Y2Byte Then
                    Value = CreateData(xmldocument, XMLY2BYTE, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, PIDTag).LH Then
                    Value = CreateData(xmldocument, XMLLH, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, PIDTag).Compensation Then
                    Value = CreateData(xmldocument, XMLCOMPENSATION, "True")
                    Tag_s.AppendChild(Value)
                End If
            End If

            ' These subclass blocks follow the PIDTag block, so their Type value is the one
            ' appended. A PICPIDTag, for example, gets the special-tag and PID elements from the
            ' earlier blocks and the value PICPID from this one.
            If TypeOf Tag Is PICPIDTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICPIDTAG
            End If

            If TypeOf Tag Is EXPPIDTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEEXPPIDTAG
            End If

            ' A compensator tag writes up to three formulas, each only when set, plus Signed and
            ' LH when True.
            If TypeOf Tag Is CompensatorTag Then
                If CType(Tag, CompensatorTag).Formula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLFORMULA, CType(Tag, CompensatorTag).Formula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, CompensatorTag).OutFormula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLOUTFORMULA, CType(Tag, CompensatorTag).OutFormula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, CompensatorTag).InvFormula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLINVERSEFORMULA, CType(Tag, CompensatorTag).InvFormula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, CompensatorTag).Signed Then
                    Value = CreateData(xmldocument, XMLSIGNED, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, CompensatorTag).LH Then
                    Value = CreateData(xmldocument, XMLLH, "True")
                    Tag_s.AppendChild(Value)
                End If
            End If

            If TypeOf Tag Is PICCompensatorTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICCOMPENSATOR
            End If

            ' RegOnOff tags store their RegType number in a Type child element, beside the formula
            ' and flag elements.
            If TypeOf Tag Is RegOnOffTag Then
                Value = CreateData(xmldocument, XMLTYPE, CInt(CType(Tag, RegOnOffTag).Type).ToString)
                Tag_s.AppendChild(Value)
                If CType(Tag, RegOnOffTag).Formula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLFORMULA, CType(Tag, RegOnOffTag).Formula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, RegOnOffTag).InvFormula IsNot Nothing Then
                    Value = CreateData(xmldocument, XMLINVERSEFORMULA, CType(Tag, RegOnOffTag).InvFormula.Expression)
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, RegOnOffTag).Signed Then
                    Value = CreateData(xmldocument, XMLSIGNED, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, RegOnOffTag).LH Then
                    Value = CreateData(xmldocument, XMLLH, "True")
                    Tag_s.AppendChild(Value)
                End If
                If CType(Tag, RegOnOffTag).Compensation Then
                    Value = CreateData(xmldocument, XMLCOMPENSATION, "True")
                    Tag_s.AppendChild(Value)
                End If
            End If

            If TypeOf Tag Is PICRegOnOffTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICREGONOFFTAG
            End If

            ' EXP RegOnOff tags add SPSide, written only when True.
            If TypeOf Tag Is EXPRegOnOffTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEEXPREGONOFFTAG
                If CType(Tag, EXPRegOnOffTag).SPSide Then
                    Value = CreateData(xmldocument, XMLSPSIDE, "True")
                    Tag_s.AppendChild(Value)
                End If
            End If

            ' Wr, PSWR, ASMS, AEMAIL, Re and Tr are always written, so a reload always sets them
            ' to the saved value.
            If Tag.WriteTag Then
                Value = CreateData(xmldocument, XMLWRITETAG, "True")
                Tag_s.AppendChild(Value)
            Else
                Value = CreateData(xmldocument, XMLWRITETAG, "False")
                Tag_s.AppendChild(Value)
            End If

            If Tag.PasswordRequired = True Then
                Value = CreateData(xmldocument, XMLPASSWORDREQUIRED, "True")
                Tag_s.AppendChild(Value)
            Else
                Value = CreateData(xmldocument, XMLPASSWORDREQUIRED, "False")
                Tag_s.AppendChild(Value)
            End If

            If Tag.SMSAllarm Then
                Value = CreateData(xmldocument, XMLSMSNOTIFY, "True")
                Tag_s.AppendChild(Value)
            Else
                Value = CreateData(xmldocument, XMLSMSNOTIFY, "False")
                Tag_s.AppendChild(Value)
            End If

            If Tag.EmailAllarm Then
                Value = CreateData(xmldocument, XMLEMAILNOTIFY, "True")
                Tag_s.AppendChild(Value)
            Else
                Value = CreateData(xmldocument, XMLEMAILNOTIFY, "False")
                Tag_s.AppendChild(Value)
            End If

            If Tag.Report Then
                Value = CreateData(xmldocument, XMLREPORT, "True")
                Tag_s.AppendChild(Value)
            Else
                Value = CreateData(xmldocument, XMLREPORT, "False")
                Tag_s.AppendChild(Value)
            End If

            If Tag.Trend Then
                Value = CreateData(xmldocument, XMLTREND, "True")
                Tag_s.AppendChild(Value)
            Else
                Value = CreateData(xmldocument, XMLTREND, "False")
                Tag_s.AppendChild(Value)
            End If

            If TypeOf Tag Is PICCompensatorTag Then
                attribute = xmldocument.CreateAttribute(XMLTYPE)
                attribute.Value = XMLTAGTYPEPICCOMPENSATOR
            End If

            ' Exactly one Type attribute is appended: the one left by the last matching block. The
            ' PICCompensatorTag block runs last, so its value wins over any earlier block.
            Tag_s.Attributes.Append(attribute)
            Return Tag_s
        End Function

        ''' <summary>
        ''' Writes one Signalation element with its Address and the two optional flags;
        ''' SerializeSystem has already dropped blank addresses.
        ''' </summary>
        Friend Shared Function SerializeSignalation(ByRef xmldocument As XmlDocument, ByVal Signalation As Signalation) As XmlNode
            Dim Node As XmlNode
            Dim Signalation_S As XmlNode = xmldocument.CreateElement(XMLSIGNALATION)

            ' The address is written untrimmed; the reader trims it.
            Node = CreateData(xmldocument, XMLADDRESS, Signalation.Address)
            Signalation_S.AppendChild(Node)

            ' Alarm and Re are written only when True. The reader turns an absent element into the
            ' Signalation's starting value, not into False.
            If Signalation.Alarm Then
                Node = CreateData(xmldocument, XMLALARM, "True")
                Signalation_S.AppendChild(Node)
            End If

            If Signalation.Report Then
                Node = CreateData(xmldocument, XMLREPORT, "True")
                Signalation_S.AppendChild(Node)
            End If

            Return Signalation_S
        End Function

        ''' <summary>
        ''' The value becomes a single text node, so characters such as &lt; and &amp; are escaped
        ''' on save and any markup in Value is kept as plain text.
        ''' </summary>
        Private Shared Function CreateData(ByRef xmldocument As XmlDocument, ByVal Header As String, ByVal Value As String) As XmlNode
            ' Header becomes the element name directly; every caller passes a constant or a fixed
            ' literal.
            Dim Node As XmlNode = xmldocument.CreateElement(Header)
            ' Each field is a single text child, so the readers recover it through InnerText.
            Dim DataNode As XmlNode = xmldocument.CreateTextNode(Value)
            Node.AppendChild(DataNode)
            Return Node
        End Function

#End Region

#Region "Deserialize"

        ''' <summary>
        ''' Loads a System from an XML project file. With Deep False only the header up to
        ''' TelephoneNumber is read, and pages, tags and signalations are skipped. The stream is
        ''' read but not closed.
        ''' </summary>
        Public Shared Function Deserialize(ByRef filestream As Global.System.IO.FileStream, Optional ByVal Deep As Boolean = True) As CalvoRix.Client.SystemStructure.System
            Dim xmlDocument As New XmlDocument
            ' With no resolver, external DTDs and entities referenced by the file are not fetched
            ' while it loads.
            xmlDocument.XmlResolver = Nothing
            ' Load throws XmlException on malformed content, before any System object is built.
            xmlDocument.Load(filestream)

            ' The document is passed on as text. Each helper parses the OuterXml of its own
            ' element into a new XmlDocument, so every helper can also be called on a lone
            ' fragment.
            Dim System As CalvoRix.Client.SystemStructure.System = DeserializeRoot(xmlDocument.InnerXml, Deep)
            Dim Page As Page
            ' DeserializeRoot returns Nothing when the document element is not named System, and
            ' this loop then throws NullReferenceException.
            For Each Page In System.Pages
                ' Linking runs only after the whole document is read, so icons find their tags
                ' even though Pages is written before Tags.
                Page.LinkTagsToIcons(System.Tags)
            Next
            Return System
        End Function

        ''' <summary>
        ''' Parses the document text again and returns the System read from its System element; Deep
        ''' is passed on unchanged.
        ''' </summary>
        Friend Shared Function DeserializeRoot(ByVal xml As String, Optional ByVal Deep As Boolean = True) As CalvoRix.Client.SystemStructure.System
            Dim System As CalvoRix.Client.SystemStructure.System = Nothing
            Dim Root As XmlNodeList
            Dim Node As XmlNode
            Dim xmlDocument As New XmlDocument
            ' The text is parsed again here, so the resolver is cleared again for this document.
            xmlDocument.XmlResolver = Nothing
            xmlDocument.LoadXml(xml)
            Root = xmlDocument.ChildNodes
            ' Declaration, comment and whitespace nodes are skipped, and only an element named
            ' System is read.
            For Each node In Root
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLSYSTEMDELIMITER
                                ' Node and node are the same variable, as Visual Basic names
                                ' ignore case.
                                System = DeserializeSystem(Node.OuterXml, Deep)
                        End Select
                End Select
            Next
            Return System
        End Function

        ''' <summary>
        ''' Reads the System element's children into a new System. Fields missing from the file keep
        ''' the values the System constructor gives them.
        ''' </summary>
        Friend Shared Function DeserializeSystem(ByVal xml As String, Optional ByVal Deep As Boolean = True) As CalvoRix.Client.SystemStructure.System
            Dim System As New CalvoRix.Client.SystemStructure.System
            Dim nodes As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            ' The string is an element's OuterXml, so ChildNodes(0) is that element and its
            ' children are the fields to read.
            nodes = xmlDocument.ChildNodes(0).ChildNodes
            ' Children are matched by name in file order, and unknown elements and non-element
            ' nodes are ignored. In a shallow load of a file written here, Name, Des and
            ' TelephoneNumber are read and then the loop ends.
            For Each Node In nodes
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLSIGNALATIONS
                                ' The Deep guards only come into play when TelephoneNumber is
                                ' missing or comes later in the file; otherwise the early exit has
                                ' already stopped the loop before these elements.
                                If Deep Then System.Signalations = DeserializeSignalations(Node.OuterXml)
                            Case XMLPAGES
                                If Deep Then System.Pages = DeserializePages(Node.OuterXml)
                            Case XMLTAGS
                                If Deep Then System.Tags = DeserializeTags(Node.OuterXml)
                            Case XMLNAME
                                ' Header fields are copied from InnerText without trimming.
                                System.Name = Node.InnerText
                            Case XMLBLACKLIST
                                System.BlackPLCList = Node.InnerText
                            Case XMLDESCRIPTION
                                System.Description = Node.InnerText
                            Case XMLTELEPHONENUMBER
                                System.TelephoneNumber = Node.InnerText
                                ' In a shallow load the loop stops at the first TelephoneNumber
                                ' element, so only elements before it in the file are read. The
                                ' writer puts Name and Des before it and BlackPLCList, the event
                                ' and the toolbar flags after it, so those keep the values the new
                                ' System starts with.
                                If Deep = False Then Exit For
                            Case XMLEVENTLOADSYSTEM
                                If Deep Then System.EventLoadSystem = Node.InnerText
                            Case XMLSHOWHMISTATUSBAR
                                ' Unlike the page flags, this value is not trimmed, so " TRUE"
                                ' with surrounding spaces loads as False.
                                If Deep Then System.ShowHMIStatusBar = CBool(IIf(Node.InnerText.ToUpper = "TRUE", True, False))
                            Case XMLSHOWHMITOOLBAR
                                If Deep Then System.ShowHMIToolBar = CBool(IIf(Node.InnerText.ToUpper = "TRUE", True, False))
                        End Select
                End Select
            Next
            Return System
        End Function

        ''' <summary>
        ''' Builds a Pages collection from the Page children of a Pages fragment, in file order;
        ''' other children are ignored.
        ''' </summary>
        Friend Shared Function DeserializePages(ByVal xml As String) As CalvoRix.Client.SystemStructure.Pages
            Dim Pages As New CalvoRix.Client.SystemStructure.Pages
            Dim nodes As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            nodes = xmlDocument.ChildNodes(0).ChildNodes
            For Each Node In nodes
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLPAGE
                                ' Each page is parsed from its own OuterXml copy.
                                Pages.Add(DeserializePage(Node.OuterXml))
                        End Select
                End Select
            Next
            Return Pages
        End Function

        ''' <summary>
        ''' Reads one Page element. Every flag except AdaptSize is set in both directions, and LLev
        ''' must be an integer or the load fails.
        ''' </summary>
        Friend Shared Function DeserializePage(ByVal xml As String) As CalvoRix.Client.SystemStructure.Page
            Dim Page As New CalvoRix.Client.SystemStructure.Page
            Dim nodes As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            nodes = xmlDocument.ChildNodes(0).ChildNodes
            For Each Node In nodes
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLICONS
                                ' Icons are loaded here but linked to their tags only later, once
                                ' all tags have been read.
                                Page.Icons = DeserializeIcons(Node.OuterXml)
                            Case XMLNAME
                                Page.Name = Node.InnerText
                            Case XMLDESCRIPTION
                                Page.Description = Node.InnerText
                            Case XMLBACKGROUNDIMAGE
                                ' The page path is copied as is, while icon image paths are
                                ' stripped of CR and LF.
                                Page.BackgroundImageURL = Node.InnerText
                            Case XMLLOGINLEVEL
                                ' An empty or non-numeric level throws FormatException, which
                                ' aborts loading the whole file.
                                Page.LevelOfLogin = CType(Integer.Parse(Node.InnerText), LevelOfSecurity)
                            Case XMLPAGEADAPTSIZE
                                ' Only ever sets True; when the element is absent or holds another
                                ' value, AdaptSize stays as the new Page starts.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Page.AdaptSize = True
                                End If
                            Case XMLADAPTTOSCREENRESOLUTION
                                ' Trim and ToUpper together make text such as " true " load as
                                ' True.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Page.AdaptToScreenResolution = True
                                Else
                                    Page.AdaptToScreenResolution = False
                                End If
                            Case XMLPASSWORDREQUIRED
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Page.PasswordRequired = True
                                Else
                                    Page.PasswordRequired = False
                                End If
                            Case XMLCLOSEWHENOPEN
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Page.CloseWhenOpen = True
                                Else
                                    Page.CloseWhenOpen = False
                                End If
                            Case XMLRUNTIMEVISIBLE
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Page.RunTimeVisible = True
                                Else
                                    Page.RunTimeVisible = False
                                End If
                        End Select
                End Select
            Next
            Return Page
        End Function

        ''' <summary>
        ''' Creates one icon per Icon child, picks its class from the Type value, fills it through
        ''' the matching reader and adds it, so Icons keeps file order.
        ''' </summary>
        Friend Shared Function DeserializeIcons(ByVal xml As String) As CalvoRix.Client.SystemStructure.Icons
            Dim Icons As New CalvoRix.Client.SystemStructure.Icons
            Dim nodes As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            nodes = xmlDocument.ChildNodes(0).ChildNodes
            Dim AnalogIcon As CalvoRix.Client.SystemStructure.AnalogIcon
            Dim SlideIcon As CalvoRix.Client.SystemStructure.SlideIcon
            Dim DigitalIcon As CalvoRix.Client.SystemStructure.DigitalIcon
            Dim GenericIcon As CalvoRix.Client.SystemStructure.GenericIcon
            Dim ClockIcon As CalvoRix.Client.SystemStructure.ClockIcon
            Dim OnOffProgramIcon As CalvoRix.Client.SystemStructure.OnOffProgramIcon
            Dim PIDIcon As CalvoRix.Client.SystemStructure.PIDIcon
            Dim CompensatorIcon As CalvoRix.Client.SystemStructure.CompensatorIcon
            Dim ModuloIcon As CalvoRix.Client.SystemStructure.ModuloIcon
            Dim DataLoggerIcon As CalvoRix.Client.SystemStructure.DataLoggerIcon
            Dim RegOnOffIcon As CalvoRix.Client.SystemStructure.RegOnOffIcon
            Dim GenericIcon1 As CalvoRix.Client.SystemStructure.GenericIcon
            Dim item As String

            For Each Node In nodes
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLICON
                                If Node.Attributes.Count > 0 Then
                                    ' The first attribute is taken as the type whatever its name.
                                    ' An unknown type value is skipped silently, while an Icon
                                    ' element with no attribute at all is loaded as a GenericIcon.
                                    item = Node.Attributes.Item(0).Value
                                    Select Case item

                                        Case XMLICONTYPEANALOG
                                            AnalogIcon = New CalvoRix.Client.SystemStructure.AnalogIcon
                                            DeserializeAnalogIcon(AnalogIcon, Node.OuterXml)
                                            Icons.Add(AnalogIcon)

                                        ' SlideIcon has its own case. A slide icon saved with Type
                                        ' Slide therefore loads with its analog fields and
                                        ' TextVisible, not as a plain analog icon.
                                        Case XMLICONTYPESLIDE
                                            SlideIcon = New CalvoRix.Client.SystemStructure.SlideIcon
                                            DeserializeSlideIcon(SlideIcon, Node.OuterXml)
                                            Icons.Add(SlideIcon)

                                        Case XMLICONTYPEDIGITAL
                                            DigitalIcon = New CalvoRix.Client.SystemStructure.DigitalIcon
                                            DeserializeDigitalIcon(DigitalIcon, Node.OuterXml)
                                            Icons.Add(DigitalIcon)

                                        Case XMLICONTYPEGENERIC
                                            GenericIcon = New CalvoRix.Client.SystemStructure.GenericIcon
                                            DeserializeGenericIcon(GenericIcon, Node.OuterXml)
                                            Icons.Add(GenericIcon)

                                        Case XMLICONTYPECLOCK
                                            ClockIcon = New CalvoRix.Client.SystemStructure.ClockIcon
                                            DeserializeClockIcon(ClockIcon, Node.OuterXml)
                                            Icons.Add(ClockIcon)

                                        Case XMLICONTYPEONOFFPROGRAM
                                            OnOffProgramIcon = New CalvoRix.Client.SystemStructure.OnOffProgramIcon
                                            DeserializeOnOffProgramIcon(OnOffProgramIcon, Node.OuterXml)
                                            Icons.Add(OnOffProgramIcon)

                                        Case XMLICONTYPEPID
                                            PIDIcon = New CalvoRix.Client.SystemStructure.PIDIcon
                                            DeserializePIDIcon(PIDIcon, Node.OuterXml)
                                            Icons.Add(PIDIcon)

                                        Case XMLICONTYPECOMPENSATOR
                                            CompensatorIcon = New CalvoRix.Client.SystemStructure.CompensatorIcon
                                            DeserializeCompensatorIcon(CompensatorIcon, Node.OuterXml)
                                            Icons.Add(CompensatorIcon)

                                        Case XMLICONTYPEMODULO
                                            ModuloIcon = New CalvoRix.Client.SystemStructure.ModuloIcon
                                            DeserializeModuloIcon(ModuloIcon, Node.OuterXml)
                                            Icons.Add(ModuloIcon)

                                        Case XMLICONTYPEDATALOGGER
                                            DataLoggerIcon = New CalvoRix.Client.SystemStructure.DataLoggerIcon
                                            DeserializeDataLoggerIcon(DataLoggerIcon, Node.OuterXml)
                                            Icons.Add(DataLoggerIcon)

                                        Case XMLICONTYPEREGONOFF
                                            RegOnOffIcon = New CalvoRix.Client.SystemStructure.RegOnOffIcon
                                            DeserializeRegOnOffIcon(RegOnOffIcon, Node.OuterXml)
                                            Icons.Add(RegOnOffIcon)

                                    End Select
                                Else
                                    ' Icon elements without any attribute load as GenericIcon.
                                    GenericIcon1 = New CalvoRix.Client.SystemStructure.GenericIcon
                                    ' DeserializeIcon runs here and again inside
                                    ' DeserializeGenericIcon, which sets the same values a second
                                    ' time.
                                    DeserializeIcon(GenericIcon1, Node.OuterXml)
                                    DeserializeGenericIcon(GenericIcon1, Node.OuterXml)
                                    Icons.Add(GenericIcon1)
                                End If
                        End Select
                End Select
            Next
            Return Icons
        End Function

        ''' <summary>
        ''' Reads the fields common to all icons from one Icon fragment. Flags, texts and paths are
        ''' set on the icon as they are met; colours, font, size and location are gathered in locals
        ''' and assigned once after the loop.
        ''' </summary>
        Friend Shared Sub DeserializeIcon(ByRef Icon As CalvoRix.Client.SystemStructure.Icon, ByVal xml As String)
            Dim nodes As XmlNodeList
            Dim node As XmlNode
            Dim xmlDocument As New XmlDocument
            Dim C As String
            ' Width, height, X and Y start at 0, so any of the four that is missing from the file
            ' loads as 0.
            Dim Size As New Size(0, 0), Location As New Point(0, 0)
            ' These defaults apply when the file lacks the element: Arial 9 Regular, opaque black
            ' text and border, and an opaque white background.
            Dim FontSize As Single = 9
            Dim FontText As String = "Arial"
            Dim FontStyle As FontStyle = Drawing.FontStyle.Regular
            ' Only CR and LF, used to strip line breaks from the ends of the image path.
            Dim Separator As Char() = {ControlChars.Cr, ControlChars.Lf}
            ' m_AF to m_BF take the FGCol channels, m_AB to m_BB the BGCol channels and m_AD to
            ' m_BD the BDCol channels.
            Dim m_AF As Integer = 255
            Dim m_RF As Integer = 0
            Dim m_GF As Integer = 0
            Dim m_BF As Integer = 0
            Dim m_AB As Integer = 255
            Dim m_RB As Integer = 255
            Dim m_GB As Integer = 255
            Dim m_BB As Integer = 255
            Dim m_AD As Integer = 255
            Dim m_RD As Integer = 0
            Dim m_GD As Integer = 0
            Dim m_BD As Integer = 0
            xmlDocument.LoadXml(xml)
            nodes = xmlDocument.ChildNodes(0).ChildNodes

            For Each node In nodes
                Select Case node.NodeType
                    Case XmlNodeType.Element
                        Select Case node.Name
                            Case XMLNAME
                                Icon.Name = node.InnerText
                            Case XMLDESCRIPTION
                                Icon.Description = node.InnerText
                            Case XMLROTATION
                                ' The number is cast straight to RotateFlipType as the writer
                                ' stored it with CInt; non-numeric text throws FormatException.
                                Icon.Rotation = CType(Integer.Parse(node.InnerText), RotateFlipType)
                            Case XMLTRASPARENTBACKGROUND
                                ' TBk, Sel and Bord are upper-cased but not trimmed, so " True"
                                ' with a leading space loads as False.
                                If node.InnerText.ToUpper = "TRUE" Then
                                    Icon.TrasparentBackground = True
                                Else
                                    Icon.TrasparentBackground = False
                                End If
                            Case XMLICONSELECTABLE
                                If node.InnerText.ToUpper = "TRUE" Then
                                    Icon.Selectable = True
                                Else
                                    Icon.Selectable = False
                                End If
                            Case XMLBORD
                                If node.InnerText.ToUpper = "TRUE" Then
                                    Icon.Bord = True
                                Else
                                    Icon.Bord = False
                                End If
                            Case XMLBACKGROUNDIMAGE
                                ' Only CR and LF are trimmed, so spaces at either end of a path
                                ' are kept.
                                Icon.BackgroundImageURL = node.InnerText.Trim(Separator)
                            Case XMLSOURCETAGS
                                ' The SrcTags fragment goes to its own reader, which keeps every
                                ' entry in order.
                                Icon.SourceTags = DeserializeSourceTags(node.OuterXml)
                            Case XMLX
                                ' X and Y are collected into Location and assigned only after the
                                ' loop, so they may appear in any order.
                                Location.X = Integer.Parse(node.InnerText)
                            Case XMLY
                                Location.Y = Integer.Parse(node.InnerText)
                            Case XMLWIDTH
                                Size.Width = Integer.Parse(node.InnerText)
                            Case XMLHEIGHT
                                Size.Height = Integer.Parse(node.InnerText)
                            Case XMLFONTSIZE
                                ' For example, 8,25 becomes 8.25 and parses as 8.25 under the
                                ' invariant culture. A size of zero or less parses here but makes
                                ' the Font built after the loop throw ArgumentException.
                                FontSize = Single.Parse(node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLFONTNAME
                                FontText = node.InnerText
                            Case XMLEVENTLEFTCLICK
                                Icon.EventLeftClick = node.InnerText
                            Case XMLEVENTRIGTHCLICK
                                Icon.EventRigthClick = node.InnerText
                            Case XMLGROUP
                                Icon.Group = node.InnerText
                            Case XMLSIZEMODE
                                ' Any text other than XMLSIZEMODESTRETCH gives Normal; an absent
                                ' element leaves SizeMode untouched.
                                If node.InnerText = XMLSIZEMODESTRETCH Then
                                    Icon.SizeMode = PictureBoxSizeMode.StretchImage
                                Else
                                    Icon.SizeMode = PictureBoxSizeMode.Normal
                                End If
                            Case XMLFOREGROUNDCOLOR
                                ' Short values are left-padded with zeros to eight digits before
                                ' splitting into AARRGGBB. For example, "80FF" becomes "000080FF"
                                ' and gives A=0, a fully transparent colour. Each pair is at most
                                ' FF, so FromArgb always gets 0 to 255; non-hex text throws
                                ' FormatException.
                                C = node.InnerText.PadLeft(8, "0"c)
                                m_AF = Integer.Parse(C.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_RF = Integer.Parse(C.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_GF = Integer.Parse(C.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_BF = Integer.Parse(C.Substring(6, 2), Globalization.NumberStyles.AllowHexSpecifier)
                            Case XMLBACKGROUNDCOLOR
                                C = node.InnerText.PadLeft(8, "0"c)
                                m_AB = Integer.Parse(C.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_RB = Integer.Parse(C.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_GB = Integer.Parse(C.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_BB = Integer.Parse(C.Substring(6, 2), Globalization.NumberStyles.AllowHexSpecifier)
                            Case XMLBORDCOLOR
                                C = node.InnerText.PadLeft(8, "0"c)
                                m_AD = Integer.Parse(C.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_RD = Integer.Parse(C.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_GD = Integer.Parse(C.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                m_BD = Integer.Parse(C.Substring(6, 2), Globalization.NumberStyles.AllowHexSpecifier)
                            ' Text that exactly equals one of these constants selects that style.
                            ' Other text, such as a combined style written as "Bold, Italic", is
                            ' split on commas and its parts joined; no known part gives Regular.
                            Case XMLFONTSTYLE
                                Select Case node.InnerText
                                    Case XMLFONTSTYLEREGULAR
                                        FontStyle = drawing.FontStyle.Regular
                                    Case XMLFONTSTYLEBOLD
                                        FontStyle = drawing.FontStyle.Bold
                                    Case XMLFONTSTYLEUL
                                        FontStyle = drawing.FontStyle.Underline
                                    Case XMLFONTSTYLEITALIC
                                        FontStyle = drawing.FontStyle.Italic
                                    Case Else
                                        FontStyle = drawing.FontStyle.Regular
                                        ' Example: "Bold, Italic" splits into "Bold" and "
                                        ' Italic"; both match after Trim, and the style becomes
                                        ' Bold Or Italic. A part such as Regular adds nothing.
                                        For Each StylePart As String In node.InnerText.Split(","c)
                                            Select Case StylePart.Trim
                                                Case XMLFONTSTYLEBOLD
                                                    FontStyle = FontStyle Or drawing.FontStyle.Bold
                                                Case XMLFONTSTYLEITALIC
                                                    FontStyle = FontStyle Or drawing.FontStyle.Italic
                                                Case XMLFONTSTYLEUL
                                                    FontStyle = FontStyle Or drawing.FontStyle.Underline
                                                ' Strikeout has no constant; this literal matches
                                                ' the enum name that Font.Style.ToString writes.
                                                Case "Strikeout"
                                                    FontStyle = FontStyle Or drawing.FontStyle.Strikeout
                                            End Select
                                        Next
                                End Select
                        End Select
                End Select
            Next
            ' Font, colours, size and location are assigned after the loop whether or not their
            ' elements were present, so any earlier values on the icon are always replaced.
            Icon.Font = New Font(FontText, FontSize, FontStyle)
            Icon.ForegroundColor = Color.FromArgb(m_AF, m_RF, m_GF, m_BF)
            Icon.BackGroundColor = Color.FromArgb(m_AB, m_RB, m_GB, m_BB)
            Icon.BordColor = Color.FromArgb(m_AD, m_RD, m_GD, m_BD)
            Icon.Size = Size
            Icon.Location = Location
        End Sub

        ''' <summary>
        ''' Reads a GenericIcon, whose saved fields are the common icon fields that SerializeIcon
        ''' writes for it.
        ''' </summary>
        Friend Shared Sub DeserializeGenericIcon(ByRef Icon As CalvoRix.Client.SystemStructure.GenericIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            ' Every typed icon reader first runs its base reader on the same fragment, then parses
            ' it again for its own elements. Base fields are therefore set before derived ones.
            DeserializeIcon(Icon, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DeserializeTextIcon(ByRef Icon As CalvoRix.Client.SystemStructure.TextIcon, ByVal xml As String)
            Dim Node As XmlNode
            Dim XmlNodeList As XmlNodeList
            Dim C As String
            Dim A As Integer, R As Integer, G As Integer, B As Integer
            Dim Location As New Point(3, 3)
            ' The text colour defaults to opaque black when the element is missing.
            A = 255 : R = 0 : G = 0 : B = 0
            ' The common icon fields are read first; this pass adds only the text position and
            ' text colour.
            DeserializeIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLTEXTX
                                ' Text coordinates must be whole numbers, or Integer.Parse throws
                                ' FormatException.
                                Icon.TextLocation.X = Integer.Parse(Node.InnerText)
                            Case XMLTEXTY
                                Icon.TextLocation.Y = Integer.Parse(Node.InnerText)
                            ' This resolves to the constant declared as XMLTextCOLOR, because
                            ' Visual Basic names ignore case.
                            Case XMLTEXTCOLOR
                                ' TxtCol uses the same padded AARRGGBB parsing as the other
                                ' colours.
                                C = Node.InnerText.PadLeft(8, "0"c)
                                A = Integer.Parse(C.Substring(0, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                R = Integer.Parse(C.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                G = Integer.Parse(C.Substring(4, 2), Globalization.NumberStyles.AllowHexSpecifier)
                                B = Integer.Parse(C.Substring(6, 2), Globalization.NumberStyles.AllowHexSpecifier)
                        End Select
                End Select
            Next
            ' ColorOfText is replaced on every call, so a colour set on the icon beforehand does
            ' not survive.
            Icon.ColorOfText = Color.FromArgb(A, R, G, B)
        End Sub

        ''' <summary>
        ''' Reads an AnalogIcon; DeserializeSlideIcon also starts with this reader.
        ''' </summary>
        Friend Shared Sub DeserializeAnalogIcon(ByRef Icon As CalvoRix.Client.SystemStructure.AnalogIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Location As New Point(3, 3)
            ' The base pass reads the common and text fields; this pass adds the analog display
            ' range and format.
            DeserializeTextIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLFORMAT
                                Icon.Format = Node.InnerText
                            Case XMLDIGITS
                                Icon.Digits = Integer.Parse(Node.InnerText)
                            Case XMLMINVALUE
                                ' Commas become points and the invariant culture is used, so 12,5
                                ' and 12.5 both give 12.5.
                                Icon.MinValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLMAXVALUE
                                Icon.MaxValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLUM
                                Icon.UM = Node.InnerText
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a ClockIcon, whose saved fields are the common and text-icon ones.
        ''' </summary>
        Friend Shared Sub DeserializeClockIcon(ByRef Icon As CalvoRix.Client.SystemStructure.ClockIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Location As New Point(3, 3)
            DeserializeTextIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads an OnOffProgramIcon; the images, texts and InverseLogic written by the DigitalIcon
        ''' block come back through DeserializeDigitalIcon.
        ''' </summary>
        Friend Shared Sub DeserializeOnOffProgramIcon(ByRef Icon As CalvoRix.Client.SystemStructure.OnOffProgramIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Location As New Point(3, 3)
            ' This icon is read through the DigitalIcon reader, not the TextIcon one, so TextX,
            ' TextY and TxtCol are not loaded for it.
            DeserializeDigitalIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a PIDIcon: text-icon fields first, then the analog display elements and the two
        ''' PID flags.
        ''' </summary>
        Friend Shared Sub DeserializePIDIcon(ByRef Icon As CalvoRix.Client.SystemStructure.PIDIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Location As New Point(3, 3)
            DeserializeTextIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLFORMAT
                                Icon.Format = Node.InnerText
                            Case XMLDIGITS
                                Icon.Digits = Integer.Parse(Node.InnerText)
                            Case XMLMINVALUE
                                Icon.MinValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLMAXVALUE
                                Icon.MaxValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLUM
                                Icon.UM = Node.InnerText
                            Case XMLPIDMODIFYAUTOMAN '23.05.2017
                                ' Any text other than "TRUE" in any case, including a value with
                                ' surrounding spaces, loads as False.
                                Icon.ModifyAutoMan = CBool(IIf(Node.InnerText.ToUpper = "TRUE", True, False))
                            Case XMLPIDPARAMETERSSIMPLIFIED
                                ' ParametersSimplified follows the same untrimmed TRUE test.
                                Icon.ParametersSimplified = CBool(IIf(Node.InnerText.ToUpper = "TRUE", True, False))
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a RegOnOffIcon: text-icon fields, the analog display elements, ModifyAutoMan and
        ''' InverseLogic.
        ''' </summary>
        Friend Shared Sub DeserializeRegOnOffIcon(ByRef Icon As CalvoRix.Client.SystemStructure.RegOnOffIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            DeserializeTextIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLFORMAT
                                Icon.Format = Node.InnerText
                            Case XMLDIGITS
                                Icon.Digits = Integer.Parse(Node.InnerText)
                            Case XMLMINVALUE
                                Icon.MinValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLMAXVALUE
                                Icon.MaxValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLUM
                                Icon.UM = Node.InnerText
                            ' XMLREGONOFFMODIFYAUTOMAN has the same text as the PID constant, so
                            ' both icon types read the same element name.
                            Case XMLREGONOFFMODIFYAUTOMAN
                                Icon.ModifyAutoMan = CBool(IIf(Node.InnerText.ToUpper = "TRUE", True, False))
                            Case XMLINVERSELOGIC
                                ' InverseLogic is trimmed before comparing, unlike ModifyAutoMan
                                ' just above.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Icon.ZeroLogic = True
                                Else
                                    Icon.ZeroLogic = False
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads both sides of a compensator icon; the two ranges are parsed the same way from
        ''' separate element names.
        ''' </summary>
        Friend Shared Sub DeserializeCompensatorIcon(ByRef Icon As CalvoRix.Client.SystemStructure.CompensatorIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Location As New Point(3, 3)
            DeserializeTextIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLFORMAT
                                Icon.Format = Node.InnerText
                            Case XMLDIGITS
                                Icon.Digits = Integer.Parse(Node.InnerText)
                            Case XMLMINVALUE
                                Icon.MinValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLMAXVALUE
                                Icon.MaxValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLUM
                                Icon.UM = Node.InnerText

                            Case XMLFORMAT2
                                Icon.OutFormat = Node.InnerText
                            Case XMLDIGITS2
                                ' OutDigits must be a whole number, like Digits.
                                Icon.OutDigits = Integer.Parse(Node.InnerText)
                            Case XMLMINVALUE2
                                Icon.OutMinValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLMAXVALUE2
                                Icon.OutMaxValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLUM2
                                Icon.OutUM = Node.InnerText
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a ModuloIcon from the common icon fields plus PlcCode and Channel; no text-icon
        ''' fields are read.
        ''' </summary>
        Friend Shared Sub DeserializeModuloIcon(ByRef Icon As CalvoRix.Client.SystemStructure.ModuloIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            DeserializeIcon(Icon, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLPLCCODE
                                ' PLCCode and Channel are parsed as Integer; non-numeric text
                                ' throws FormatException.
                                Icon.PLCCode = Integer.Parse(Node.InnerText)
                            Case XMLCHANNEL
                                Icon.Channel = Integer.Parse(Node.InnerText)
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a DataLoggerIcon from the common icon fields alone.
        ''' </summary>
        Friend Shared Sub DeserializeDataLoggerIcon(ByRef Icon As CalvoRix.Client.SystemStructure.DataLoggerIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Location As New Point(3, 3)
            DeserializeIcon(Icon, xml)
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DataLoggerIcon(ByRef Icon As CalvoRix.Client.SystemStructure.ModuloIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            DeserializeIcon(Icon, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a SlideIcon: everything the analog reader loads, then TextVisible.
        ''' </summary>
        Friend Shared Sub DeserializeSlideIcon(ByRef Icon As CalvoRix.Client.SystemStructure.SlideIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            ' Slide icons load every analog field first, then only TextVisible here.
            DeserializeAnalogIcon(Icon, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLTEXTVISIBLE
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Icon.TextVisible = True
                                Else
                                    Icon.TextVisible = False
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a DigitalIcon from the common fields plus images, texts and InverseLogic; no
        ''' text-icon fields are read.
        ''' </summary>
        Friend Shared Sub DeserializeDigitalIcon(ByRef Icon As CalvoRix.Client.SystemStructure.DigitalIcon, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim Separator As Char() = {ControlChars.Cr, ControlChars.Lf}
            Dim XmlDocument As New XmlDocument
            DeserializeIcon(Icon, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLTRUEIMAGE
                                ' Only CR and LF are trimmed from image paths, matching the
                                ' background image handling.
                                Icon.TrueImage = Node.InnerText.Trim(Separator)
                            Case XMLFALSEIMAGE
                                Icon.FalseImage = Node.InnerText.Trim(Separator)
                            Case XMLTRUETEXT
                                ' TrueText and FalseText are copied verbatim; each is set only
                                ' when its own element is present.
                                Icon.TrueText = Node.InnerText
                            Case XMLFALSETEXT
                                Icon.FalseText = Node.InnerText
                            Case XMLINVERSELOGIC
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Icon.ZeroLogic = True
                                Else
                                    Icon.ZeroLogic = False
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Collects the SrcTag texts of an SrcTags fragment into a new StringCollection.
        ''' </summary>
        Friend Shared Function DeserializeSourceTags(ByVal xml As String) As StringCollection
            Dim SourceTags As New StringCollection
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLSOURCETAG
                                ' Every SrcTag is kept in file order, including duplicates and
                                ' empty entries.
                                SourceTags.Add(Node.InnerText)
                        End Select
                End Select
            Next
            Return SourceTags
        End Function

        ''' <summary>
        ''' Builds a Tags collection from the Tag children, creating each tag from its Type value
        ''' and filling it through the matching reader.
        ''' </summary>
        Friend Shared Function DeserializeTags(ByVal xml As String) As CalvoRix.Client.SystemStructure.Tags
            Dim Tags As New CalvoRix.Client.SystemStructure.Tags
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            Dim NumTag As CalvoRix.Client.SystemStructure.NumericTag
            Dim formulaTag As CalvoRix.Client.SystemStructure.FormulaTag
            Dim DigitalTag As CalvoRix.Client.SystemStructure.DigitalTag
            Dim PICClockTag As CalvoRix.Client.SystemStructure.PICClockTag
            Dim EXPClockTag As CalvoRix.Client.SystemStructure.EXPClockTag
            Dim PICTimeTag As CalvoRix.Client.SystemStructure.PICTimeTag
            Dim PICONOFFProgramTag As CalvoRix.Client.SystemStructure.PICOnOffProgramTag
            Dim EXPONOFFProgramTag As CalvoRix.Client.SystemStructure.EXPOnOffProgramTag
            Dim PICPIDTag As CalvoRix.Client.SystemStructure.PICPIDTag
            Dim EXPPIDTag As CalvoRix.Client.SystemStructure.EXPPIDTag
            Dim EXPRegOnOffTag As CalvoRix.Client.SystemStructure.EXPRegOnOffTag
            Dim PICCompensatorTag As CalvoRix.Client.SystemStructure.PICCompensatorTag
            Dim PICRegOnOffTag As CalvoRix.Client.SystemStructure.PICRegOnOffTag
            Dim EXPRegOnOff As CalvoRix.Client.SystemStructure.EXPRegOnOffTag
            Dim DataLogger As CalvoRix.Client.SystemStructure.DataLoggerTag
            Dim item As String

            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLTAG
                                If Node.Attributes.Count > 0 Then
                                    ' The first attribute is taken as the type whatever its name;
                                    ' the writer emits only Type. A Tag element without
                                    ' attributes, or with a type not listed here, is skipped
                                    ' without error and its tag is absent after loading.
                                    item = Node.Attributes.Item(0).Value
                                    Select Case item
                                        Case XMLTAGTYPENUMERIC
                                            ' Each case creates the tag, fills it and adds it, so
                                            ' Tags keeps file order.
                                            NumTag = New CalvoRix.Client.SystemStructure.NumericTag
                                            DeserializeNumericTag(NumTag, Node.OuterXml)
                                            Tags.Add(NumTag)
                                        Case XMLTAGTYPEFORMULA
                                            formulaTag = New CalvoRix.Client.SystemStructure.FormulaTag
                                            DeserializeNumericTag(formulaTag, Node.OuterXml)
                                            ' Any Source stored for a Formula tag is discarded
                                            ' after the numeric fields are read.
                                            formulaTag.Source = Nothing
                                            Tags.Add(formulaTag)
                                        Case XMLTAGTYPEDIGITAL
                                            DigitalTag = New CalvoRix.Client.SystemStructure.DigitalTag
                                            DeserializeDigitalTag(DigitalTag, Node.OuterXml)
                                            Tags.Add(DigitalTag)
                                        Case XMLTAGTYPEPICCLOCK
                                            PICClockTag = New CalvoRix.Client.SystemStructure.PICClockTag
                                            DeserializePICClockTag(PICClockTag, Node.OuterXml)
                                            Tags.Add(PICClockTag)
                                        Case XMLTAGTYPEEXPCLOCK
                                            EXPClockTag = New CalvoRix.Client.SystemStructure.EXPClockTag
                                            DeserializeEXPClockTag(EXPClockTag, Node.OuterXml)
                                            Tags.Add(EXPClockTag)
                                        Case XMLTAGTYPEPICTIMECLOCK
                                            PICTimeTag = New CalvoRix.Client.SystemStructure.PICTimeTag
                                            DeserializePICTimeTag(PICTimeTag, Node.OuterXml)
                                            Tags.Add(PICTimeTag)
                                        Case XMLTAGTYPEPICONOFFPROGRAM
                                            PICONOFFProgramTag = New CalvoRix.Client.SystemStructure.PICOnOffProgramTag
                                            DeserializePICOnOffProgramTag(PICONOFFProgramTag, Node.OuterXml)
                                            Tags.Add(PICONOFFProgramTag)
                                        Case XMLTAGTYPEEXPONOFFPROGRAM
                                            EXPONOFFProgramTag = New CalvoRix.Client.SystemStructure.EXPOnOffProgramTag
                                            DeserializeEXPOnOffProgramTag(EXPONOFFProgramTag, Node.OuterXml)
                                            Tags.Add(EXPONOFFProgramTag)
                                        Case XMLTAGTYPEPICPIDTAG
                                            PICPIDTag = New CalvoRix.Client.SystemStructure.PICPIDTag
                                            DeserializePICPIDTag(PICPIDTag, Node.OuterXml)
                                            Tags.Add(PICPIDTag)
                                        Case XMLTAGTYPEEXPPIDTAG
                                            EXPPIDTag = New CalvoRix.Client.SystemStructure.EXPPIDTag
                                            DeserializeEXPPIDTag(EXPPIDTag, Node.OuterXml)
                                            Tags.Add(EXPPIDTag)
                                        Case XMLTAGTYPEEXPREGONOFFTAG
                                            EXPRegOnOffTag = New CalvoRix.Client.SystemStructure.EXPRegOnOffTag
                                            DeserializeEXPRegOnOffTag(EXPRegOnOffTag, Node.OuterXml)
                                            Tags.Add(EXPRegOnOffTag)
                                        Case XMLTAGTYPEPICCOMPENSATOR
                                            PICCompensatorTag = New CalvoRix.Client.SystemStructure.PICCompensatorTag
                                            DeserializePICCompensatorTag(PICCompensatorTag, Node.OuterXml)
                                            Tags.Add(PICCompensatorTag)
                                        Case XMLTAGTYPEPICREGONOFFTAG
                                            PICRegOnOffTag = New CalvoRix.Client.SystemStructure.PICRegOnOffTag
                                            DeserializePICRegOnOffTag(PICRegOnOffTag, Node.OuterXml)
                                            Tags.Add(PICRegOnOffTag)
                                        Case XMLTAGTYPEEXPREGONOFFTAG
                                            EXPRegOnOff = New CalvoRix.Client.SystemStructure.EXPRegOnOffTag
                                            DeserializeEXPRegOnOffTag(EXPRegOnOff, Node.OuterXml)
                                            Tags.Add(EXPRegOnOff)
                                        Case XMLTAGTYPEDATALOGGER
                                            DataLogger = New CalvoRix.Client.SystemStructure.DataLoggerTag
                                            DeserializeDataLoggerTag(DataLogger, Node.OuterXml)
                                            Tags.Add(DataLogger)
                                    End Select

                                End If

                        End Select
                End Select
            Next
            Return Tags
        End Function

#Region "Signalations"

        ''' <summary>
        ''' Builds Signalations from the Signalation children, in file order.
        ''' </summary>
        Friend Shared Function DeserializeSignalations(ByVal xml As String) As CalvoRix.Client.SystemStructure.Signalations
            Dim signalations As New CalvoRix.Client.SystemStructure.Signalations
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim signalation As CalvoRix.Client.SystemStructure.Signalation
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLSIGNALATION
                                signalation = New CalvoRix.Client.SystemStructure.Signalation
                                ' Unlike the writer, the reader keeps signalations whose address
                                ' is blank.
                                DeserializeSignalation(signalation, Node.OuterXml)
                                signalations.Add(signalation)
                        End Select

                End Select
            Next
            Return signalations
        End Function

        ''' <summary>
        ''' Fills a Signalation from its Address, Alarm and Re elements; other children are ignored.
        ''' </summary>
        Friend Shared Sub DeserializeSignalation(ByRef Signalation As CalvoRix.Client.SystemStructure.Signalation, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLADDRESS
                                ' The address is trimmed on load, so surrounding spaces in the
                                ' file are dropped.
                                Signalation.Address = Node.InnerText.Trim
                            Case XMLALARM
                                ' Trim and ToUpper make " true " load as True; any other text
                                ' gives False.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Signalation.Alarm = True
                                Else
                                    Signalation.Alarm = False
                                End If
                            Case XMLREPORT
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Signalation.Report = True
                                Else
                                    Signalation.Report = False
                                End If
                        End Select
                End Select
            Next
        End Sub

#End Region

#Region "Tags"

        ''' <summary>
        ''' Reads the fields common to all tags. Each typed tag reader calls this, directly or
        ''' through its base reader, before reading its own fields.
        ''' </summary>
        Friend Shared Sub DeserializeTag(ByRef Tag As CalvoRix.Client.SystemStructure.Tag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLNAME
                                ' Name and Des are copied without trimming.
                                Tag.Name = Node.InnerText
                            Case XMLDESCRIPTION
                                Tag.Description = Node.InnerText
                            Case XMLSOURCE
                                ' Source.Parse must accept whatever Source.ToString wrote; a
                                ' failure here aborts the load.
                                Tag.Source = Source.Parse(Node.InnerText)
                            Case XMLLOGINLEVEL
                                ' The integer is cast straight to LevelOfSecurity; the cast does
                                ' not check that the number is a defined member.
                                Tag.LoginModifyLevel = CType(Integer.Parse(Node.InnerText), LevelOfSecurity)
                            Case XMLUPDATEEVERY
                                Tag.UpdateEvery = Integer.Parse(Node.InnerText)
                            Case XMLTAGISOPCITEM
                                ' The Boolean fields below share one rule: upper-case, trim and
                                ' compare with TRUE, otherwise False.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsOPCItem = True
                                Else
                                    Tag.IsOPCItem = False
                                End If
                            Case XMLTAGOPCITEM
                                Tag.OPCItem = Node.InnerText
                            Case XMLWRITETAG
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.WriteTag = True
                                Else
                                    Tag.WriteTag = False
                                End If
                            Case XMLPASSWORDREQUIRED
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.PasswordRequired = True
                                Else
                                    Tag.PasswordRequired = False
                                End If
                            Case XMLALARM
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Allarm = True
                                Else
                                    Tag.Allarm = False
                                End If
                            Case XMLSMSNOTIFY
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.SMSAllarm = True
                                Else
                                    Tag.SMSAllarm = False
                                End If
                            Case XMLEMAILNOTIFY
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.EmailAllarm = True
                                Else
                                    Tag.EmailAllarm = False
                                End If
                            Case XMLREPORT
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Report = True
                                Else
                                    Tag.Report = False
                                End If
                            Case XMLTREND
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Trend = True
                                Else
                                    Tag.Trend = False
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a NumericTag or a FormulaTag: common fields first, then formulas, thresholds,
        ''' range and the Sgn and LH flags.
        ''' </summary>
        Friend Shared Sub DeserializeNumericTag(ByRef Tag As CalvoRix.Client.SystemStructure.NumericTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            DeserializeTag(Tag, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLFORMULA
                                ' A new Formula is built from the stored expression text for each
                                ' element found.
                                Tag.Formula = New Formula(Node.InnerText)
                            Case XMLINVERSEFORMULA
                                Tag.InvFormula = New Formula(Node.InnerText)
                            Case XMLWARNINGTHRESHOLDMINVALUE
                                ' Integer.Parse throws FormatException on fractional text such as
                                ' "40.5", so these elements must hold whole numbers.
                                Tag.WarningThresholdMinValue = Integer.Parse(Node.InnerText)
                            Case XMLWARNINGTHRESHOLDMAXVALUE
                                Tag.WarningThresholdMaxValue = Integer.Parse(Node.InnerText)
                            Case XMLALLARMTHRESHOLDMINVALUE
                                Tag.AllarmThresholdMinValue = Integer.Parse(Node.InnerText)
                            Case XMLALLARMTHRESHOLDMAXVALUE
                                Tag.AllarmThresholdMaxValue = Integer.Parse(Node.InnerText)
                            Case XMLMINVALUE
                                ' The range accepts either decimal separator, unlike the
                                ' thresholds above, which must be integers.
                                Tag.MinValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLMAXVALUE
                                Tag.MaxValue = Double.Parse(Node.InnerText.Replace(","c, "."c), Globalization.CultureInfo.InvariantCulture)
                            Case XMLSIGNED
                                ' Only ever sets True; an absent or other value leaves the flag as
                                ' the new tag starts.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Signed = True
                                End If
                            Case XMLLH
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.LH = True
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads the twelve hex addresses and ten bit numbers shared by on/off program, PID,
        ''' RegOnOff, compensator and data logger tags.
        ''' </summary>
        Friend Shared Sub DeserializeSpecialTag(ByRef Tag As CalvoRix.Client.SystemStructure.SpecialTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLWORKBUFFERADDRESS
                                ' Addresses are hex text and are converted back by
                                ' BinaryConverter.HexToDec.
                                Tag.WorkBufferAddress = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLPROGRAMBUFFERADDRESS
                                Tag.ProgramBufferAddress = BinaryConverter.HexToDec(Node.InnerText)

                            Case XMLBUFFER1ADDRESS
                                ' Each address is converted on its own; an absent element leaves
                                ' that property as the new tag starts.
                                Tag.Buffer1Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER2ADDRESS
                                Tag.Buffer2Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER3ADDRESS
                                Tag.Buffer3Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER4ADDRESS
                                Tag.Buffer4Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER5ADDRESS
                                Tag.Buffer5Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER6ADDRESS
                                Tag.Buffer6Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER7ADDRESS
                                Tag.Buffer7Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER8ADDRESS
                                Tag.Buffer8Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER9ADDRESS
                                Tag.Buffer9Address = BinaryConverter.HexToDec(Node.InnerText)
                            Case XMLBUFFER10ADDRESS
                                Tag.Buffer10Address = BinaryConverter.HexToDec(Node.InnerText)

                            Case XMLBITNUMBER1
                                ' Byte.Parse accepts 0 to 255 only; larger values throw
                                ' OverflowException and stop the load.
                                Tag.BitNumber1 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER2
                                Tag.BitNumber2 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER3
                                Tag.BitNumber3 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER4
                                Tag.BitNumber4 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER5
                                Tag.BitNumber5 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER6
                                Tag.BitNumber6 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER7
                                Tag.BitNumber7 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER8
                                Tag.BitNumber8 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER9
                                Tag.BitNumber9 = Byte.Parse(Node.InnerText)
                            Case XMLBITNUMBER10
                                Tag.BitNumber10 = Byte.Parse(Node.InnerText)
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a DigitalTag: common fields, then Bit and THAL.
        ''' </summary>
        Friend Shared Sub DeserializeDigitalTag(ByRef Tag As CalvoRix.Client.SystemStructure.DigitalTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            DeserializeTag(Tag, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLBIT
                                ' NumberOfBit is parsed with Byte.Parse, so it must lie in 0 to
                                ' 255.
                                Tag.NumberOfBit = Byte.Parse(Node.InnerText)
                            Case XMLTHROWALLARM
                                ' ThrowAllarm is read as an integer, matching the ToString used
                                ' when writing.
                                Tag.ThrowAllarm = Integer.Parse(Node.InnerText)
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DeserializeClockTag(ByRef Tag As CalvoRix.Client.SystemStructure.ClockTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument
            DeserializeTag(Tag, xml)
            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Reads an OnOffProgramTag: special-tag addresses and bits first, then Mode and Bit.
        ''' </summary>
        Friend Shared Sub DeserializeOnOffProgramTag(ByRef Tag As CalvoRix.Client.SystemStructure.OnOffProgramTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeSpecialTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLMODE
                                ' The mode is stored as its enum number, so renumbering
                                ' ProgramMode changes the meaning of saved files.
                                Tag.Mode = CType(Integer.Parse(Node.InnerText), OnOffProgramTag.ProgramMode)
                            Case XMLBIT
                                ' For on/off program tags, the shared Bit element holds OutputBit.
                                Tag.OutputBit = Byte.Parse(Node.InnerText)
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a PIDTag: special-tag fields, then the subtype, formulas, flags and loop time.
        ''' </summary>
        Friend Shared Sub DeserializePIDTag(ByRef Tag As CalvoRix.Client.SystemStructure.PIDTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            ' Buffer addresses and bit numbers come from the SpecialTag pass; this pass adds the
            ' PID settings.
            DeserializeSpecialTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLTYPE
                                ' This matches the child element Type, not the Type attribute,
                                ' because only child nodes are iterated.
                                Tag.Type = CType(Integer.Parse(Node.InnerText), PIDTag.PIDType)
                            Case XMLFORMULA
                                ' Formulas are rebuilt as new Formula objects from the stored
                                ' text.
                                Tag.Formula = New Formula(Node.InnerText)
                            Case XMLINVERSEFORMULA
                                Tag.InvFormula = New Formula(Node.InnerText)
                            Case XMLSIGNED
                                ' Signed, SPSide, Y2B and LH only ever become True here, so an
                                ' absent element leaves the starting value.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Signed = True
                                End If
                            Case XMLSPSIDE
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.SPSide = True
                                End If
                            Case XMLY2BYTE
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Y2Byte = True
                                End If
                            Case XMLTLOOP
                                ' Parsed as a Double with the current culture, although the writer
                                ' stores TLoop rounded to a whole number.
                                Tag.TLoop = Double.Parse(Node.InnerText)
                            Case XMLLH
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.LH = True
                                End If
                            ' Unlike the other flags, Compensation is also set back to False for
                            ' any value other than "TRUE".
                            Case XMLCOMPENSATION
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Compensation = True
                                Else
                                    Tag.Compensation = False
                                End If
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DeserializeDataLoggerTag(ByRef Tag As CalvoRix.Client.SystemStructure.DataLoggerTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            ' A data logger also gets the buffer addresses and bit numbers written by the
            ' SpecialTag block of the writer.
            DeserializeSpecialTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case "Type1"
                                ' Channel Type texts are copied verbatim.
                                Tag.Type1 = Node.InnerText
                            Case "Type2"
                                Tag.Type2 = Node.InnerText
                            Case "Type3"
                                Tag.Type3 = Node.InnerText
                            Case "Type4"
                                Tag.Type4 = Node.InnerText
                            Case "Type5"
                                Tag.Type5 = Node.InnerText

                            Case "Formula1"
                                ' Channel formulas stay plain strings; no Formula object is built.
                                Tag.Formula1 = Node.InnerText
                            Case "Formula2"
                                Tag.Formula2 = Node.InnerText
                            Case "Formula3"
                                Tag.Formula3 = Node.InnerText
                            Case "Formula4"
                                Tag.Formula4 = Node.InnerText
                            Case "Formula5"
                                Tag.Formula5 = Node.InnerText

                            ' The five channels repeat the same element set with the suffixes 1 to
                            ' 5.
                            Case "ISPOINTER1"
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsPointer1 = True
                                Else
                                    Tag.IsPointer1 = False
                                End If
                            Case "ISPOINTER2"
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsPointer2 = True
                                Else
                                    Tag.IsPointer2 = False
                                End If
                            Case "ISPOINTER3"
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsPointer3 = True
                                Else
                                    Tag.IsPointer3 = False
                                End If
                            Case "ISPOINTER4"
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsPointer4 = True
                                Else
                                    Tag.IsPointer4 = False
                                End If
                            Case "ISPOINTER5"
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsPointer5 = True
                                Else
                                    Tag.IsPointer5 = False
                                End If


                            Case "Format1"
                                Tag.Format1 = Node.InnerText
                            ' XMLFORMAT2 has the text "Format2", the same as the literal
                            ' SerializeTag writes for logger channel 2; the constant and that
                            ' literal must stay equal.
                            Case XMLFORMAT2
                                Tag.Format2 = Node.InnerText
                            Case "Format3"
                                Tag.Format3 = Node.InnerText
                            Case "Format4"
                                Tag.Format4 = Node.InnerText
                            Case "Format5"
                                Tag.Format5 = Node.InnerText

                            Case "Name1"
                                Tag.Name1 = Node.InnerText
                            Case "Name2"
                                Tag.Name2 = Node.InnerText
                            Case "Name3"
                                Tag.Name3 = Node.InnerText
                            Case "Name4"
                                Tag.Name4 = Node.InnerText
                            Case "Name5"
                                Tag.Name5 = Node.InnerText

                            Case "Des1"
                                ' Des1 to Des5 fill the Remark properties.
                                Tag.Remark1 = Node.InnerText
                            Case "Des2"
                                Tag.Remark2 = Node.InnerText
                            Case "Des3"
                                Tag.Remark3 = Node.InnerText
                            Case "Des4"
                                Tag.Remark4 = Node.InnerText
                            Case "Des5"
                                Tag.Remark5 = Node.InnerText

                            Case "UM1"
                                ' UM1 to UM5 fill the EU properties.
                                Tag.EU1 = Node.InnerText
                            ' XMLUM2 has the text "UM2", the same as the literal written for
                            ' logger channel 2 in SerializeTag; keep them equal.
                            Case XMLUM2
                                Tag.EU2 = Node.InnerText
                            Case "UM3"
                                Tag.EU3 = Node.InnerText
                            Case "UM4"
                                Tag.EU4 = Node.InnerText
                            Case "UM5"
                                Tag.EU5 = Node.InnerText

                            Case XMLTRACKS
                                ' Tracks, Size and SamplingTime must be whole numbers, or
                                ' Integer.Parse throws FormatException.
                                Tag.Tracks = Integer.Parse(Node.InnerText)
                            Case XMLSIZE
                                Tag.Size = Integer.Parse(Node.InnerText)
                            Case XMLSAMPLINGTIME
                                Tag.SamplingTime = Integer.Parse(Node.InnerText)

                            Case XMLISDATETIME
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.IsDateTime = True
                                Else
                                    Tag.IsDateTime = False
                                End If


                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a RegOnOffTag: special-tag fields, then RegType, formulas and flags.
        ''' </summary>
        Friend Shared Sub DeserializeRegOnOffTag(ByRef Tag As CalvoRix.Client.SystemStructure.RegOnOffTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeSpecialTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLTYPE
                                ' The stored number is cast straight to RegType, so renumbering
                                ' that enum changes the meaning of saved files.
                                Tag.Type = CType(Integer.Parse(Node.InnerText), RegOnOffTag.RegType)
                            Case XMLFORMULA
                                Tag.Formula = New Formula(Node.InnerText)
                            Case XMLINVERSEFORMULA
                                Tag.InvFormula = New Formula(Node.InnerText)
                            Case XMLSIGNED
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Signed = True
                                End If
                            Case XMLLH
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.LH = True
                                End If
                            Case XMLCOMPENSATION
                                ' Compensation is set in both directions, as in the PID reader.
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Compensation = True
                                Else
                                    Tag.Compensation = False
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' PIC PID tags store nothing beyond the PID elements, so DeserializePIDTag supplies every
        ''' field.
        ''' </summary>
        Friend Shared Sub DeserializePICPIDTag(ByRef Tag As CalvoRix.Client.SystemStructure.PICPIDTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializePIDTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' EXP PID tags likewise store nothing beyond the PID elements.
        ''' </summary>
        Friend Shared Sub DeserializeEXPPIDTag(ByRef Tag As CalvoRix.Client.SystemStructure.EXPPIDTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializePIDTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DeserializeEXPRegOnOffTag(ByRef Tag As CalvoRix.Client.SystemStructure.EXPRegOnOffTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            ' All RegOnOff fields are read first; this pass adds only SPSide.
            DeserializeRegOnOffTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLSPSIDE
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.SPSide = True
                                End If
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' PIC RegOnOff tags store nothing beyond the RegOnOff elements.
        ''' </summary>
        Friend Shared Sub DeserializePICRegOnOffTag(ByRef Tag As CalvoRix.Client.SystemStructure.PICRegOnOffTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeRegOnOffTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads a CompensatorTag: special-tag fields, then its three formulas and the Sgn and LH
        ''' flags.
        ''' </summary>
        Friend Shared Sub DeserializeCompensatorTag(ByRef Tag As CalvoRix.Client.SystemStructure.CompensatorTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeSpecialTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                            Case XMLOUTFORMULA
                                ' OutFormula is read for compensator tags only.
                                Tag.OutFormula = New Formula(Node.InnerText)
                            Case XMLFORMULA
                                Tag.Formula = New Formula(Node.InnerText)
                            Case XMLINVERSEFORMULA
                                Tag.InvFormula = New Formula(Node.InnerText)
                            Case XMLSIGNED
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.Signed = True
                                End If
                            Case XMLLH
                                If Node.InnerText.ToUpper.Trim = "TRUE" Then
                                    Tag.LH = True
                                End If
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DeserializePICCompensatorTag(ByRef Tag As CalvoRix.Client.SystemStructure.PICCompensatorTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            ' PIC compensators add no elements of their own; every field comes from the
            ' compensator reader.
            DeserializeCompensatorTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        Friend Shared Sub DeserializePICClockTag(ByRef Tag As CalvoRix.Client.SystemStructure.ClockTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            ' Clock tags store only the common tag fields, so every clock reader reduces to
            ' DeserializeTag.
            DeserializeClockTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' EXP clock tags, like PIC clock tags, store only the common tag fields.
        ''' </summary>
        Friend Shared Sub DeserializeEXPClockTag(ByRef Tag As CalvoRix.Client.SystemStructure.ClockTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeClockTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' PIC time tags store only the common tag fields.
        ''' </summary>
        Friend Shared Sub DeserializePICTimeTag(ByRef Tag As CalvoRix.Client.SystemStructure.ClockTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeClockTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' PIC on/off program tags store nothing beyond the on/off program elements.
        ''' </summary>
        Friend Shared Sub DeserializePICOnOffProgramTag(ByRef Tag As CalvoRix.Client.SystemStructure.PICOnOffProgramTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeOnOffProgramTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

        ''' <summary>
        ''' EXP on/off program tags store nothing beyond the on/off program elements.
        ''' </summary>
        Friend Shared Sub DeserializeEXPOnOffProgramTag(ByRef Tag As CalvoRix.Client.SystemStructure.EXPOnOffProgramTag, ByVal xml As String)
            Dim XmlNodeList As XmlNodeList
            Dim Node As XmlNode
            Dim XmlDocument As New XmlDocument

            DeserializeOnOffProgramTag(Tag, xml)

            XmlDocument.LoadXml(xml)
            XmlNodeList = XmlDocument.ChildNodes(0).ChildNodes
            For Each Node In XmlNodeList
                Select Case Node.NodeType
                    Case XmlNodeType.Element
                        Select Case Node.Name
                        End Select
                End Select
            Next
        End Sub

#End Region

#End Region

    End Class

End Namespace
