' Defines three plain data classes shaped for XmlSerializer: an address record (Zaddr1Val), a
' delivery-line record (ZLIPS) and a one-line text record (Ztline). Each class keeps one private
' field per public read-write property, and each accessor only reads or writes that field, so data
' moves straight between the XML elements and the fields with no checks or conversions in between.
' Attributes on each class and property fix the XML namespace, the element names and how they are
' qualified. No members are shared between instances or classes, and no call order is required
' beyond setting properties before an instance is serialized.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AII_GetDeliveryRFIDNew4
    
    ''' <summary>
    ''' The XmlType namespace places Zaddr1Val in the mixed-case functions namespace, and its
    ''' properties carry mixed-case element names. XmlSerializer creates instances through the
    ''' implicit public parameterless constructor. Adding a constructor that takes parameters,
    ''' without also declaring a parameterless one, would make deserialization of this type fail.
    ''' DebuggerStepThrough makes the debugger step over these accessors. DesignerCategory("code")
    ''' opens the file in the code editor rather than a designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:sap-com:document:sap:soap:functions:mc-style")>  _
    Public Class Zaddr1Val
        
        ''' <summary>
        ''' Each backing field pairs with exactly one property below and starts as Nothing.
        ''' XmlSerializer leaves a Nothing string element out of the output. On reading, an absent
        ''' element leaves the field Nothing, while an empty element sets it to "".
        ''' </summary>
        Private addrnumberField As String
        
        Private addrhandleField As String
        
        Private nationField As String
        
        ''' <summary>
        ''' Kept as a String, so no date parsing or validation happens here. Whatever text arrives,
        ''' in whatever format, is stored and written back unchanged.
        ''' </summary>
        Private dateField As String
        
        Private dateFromField As String
        
        Private dateToField As String
        
        Private titleField As String
        
        Private name1Field As String
        
        Private name2Field As String
        
        Private name3Field As String
        
        Private name4Field As String
        
        Private nameTxtField As String
        
        Private nameCoField As String
        
        Private city1Field As String
        
        Private city2Field As String
        
        Private cityCodeField As String
        
        Private citypCodeField As String
        
        Private homeCityField As String
        
        Private cityhCodeField As String
        
        Private chckstatusField As String
        
        Private regiogroupField As String
        
        Private postCode1Field As String
        
        Private postCode2Field As String
        
        Private postCode3Field As String
        
        Private pcode1ExtField As String
        
        Private pcode2ExtField As String
        
        Private pcode3ExtField As String
        
        Private poBoxField As String
        
        ''' <summary>
        ''' Serialized like every other string field whenever it holds a value. Nothing in this
        ''' class suppresses or ignores it.
        ''' </summary>
        Private dontUsePField As String
        
        Private poBoxNumField As String
        
        Private poBoxLocField As String
        
        Private cityCode2Field As String
        
        Private poBoxRegField As String
        
        Private poBoxCtyField As String
        
        Private postalareaField As String
        
        Private transpzoneField As String
        
        Private streetField As String
        
        Private dontUseSField As String
        
        Private streetcodeField As String
        
        Private streetabbrField As String
        
        Private houseNum1Field As String
        
        Private houseNum2Field As String
        
        Private houseNum3Field As String
        
        Private strSuppl1Field As String
        
        Private strSuppl2Field As String
        
        Private strSuppl3Field As String
        
        Private locationField As String
        
        Private buildingField As String
        
        Private floorField As String
        
        Private roomnumberField As String
        
        Private countryField As String
        
        Private languField As String
        
        Private regionField As String
        
        Private sort1Field As String
        
        Private sort2Field As String
        
        Private sortPhnField As String
        
        Private addroriginField As String
        
        Private extension1Field As String
        
        Private extension2Field As String
        
        Private timeZoneField As String
        
        Private taxjurcodeField As String
        
        Private addressIdField As String
        
        Private remarkField As String
        
        Private languCreaField As String
        
        Private defltCommField As String
        
        Private telNumberField As String
        
        Private telExtensField As String
        
        Private faxNumberField As String
        
        Private faxExtensField As String
        
        Private addrGroupField As String
        
        Private loccoField As String
        
        Private scacdField As String
        
        ''' <summary>
        ''' Backs CustomerNumber. That property is written under an explicit element name, not under
        ''' its own name.
        ''' </summary>
        Private customerNumberField As String
        
        Private vendorNumberField As String
        
        Private extendedPostalCodeField As String
        
        ''' <summary>
        ''' Unqualified form writes the child element without a namespace, even though the enclosing
        ''' type has one. No element name is given here, so the element is named after the property,
        ''' case included: "Addrnumber". Renaming this property therefore changes the XML contract.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Addrnumber() As String
            Get
                Return Me.addrnumberField
            End Get
            Set
                ' Setters store the value as given, with no trimming, length limit or
                ' Nothing-to-empty conversion. What a caller assigns is exactly what gets
                ' serialized.
                Me.addrnumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Addrhandle() As String
            Get
                Return Me.addrhandleField
            End Get
            Set
                Me.addrhandleField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Nation() As String
            Get
                Return Me.nationField
            End Get
            Set
                Me.nationField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The square brackets escape the Visual Basic keyword Date so it can be used as a property
        ''' name. The XML element is still called "Date", without brackets.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property [Date]() As String
            Get
                Return Me.dateField
            End Get
            Set
                Me.dateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DateFrom and DateTo are independent strings. Nothing here checks that one precedes the
        ''' other, or that either one is set when the other is.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DateFrom() As String
            Get
                Return Me.dateFromField
            End Get
            Set
                Me.dateFromField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DateTo() As String
            Get
                Return Me.dateToField
            End Get
            Set
                Me.dateToField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Name1 through Name4 are separate elements. Nothing in this class joins them, so a
        ''' consumer has to combine them itself if it needs to.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Name1() As String
            Get
                Return Me.name1Field
            End Get
            Set
                Me.name1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Name2() As String
            Get
                Return Me.name2Field
            End Get
            Set
                Me.name2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Name3() As String
            Get
                Return Me.name3Field
            End Get
            Set
                Me.name3Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Name4() As String
            Get
                Return Me.name4Field
            End Get
            Set
                Me.name4Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property NameTxt() As String
            Get
                Return Me.nameTxtField
            End Get
            Set
                Me.nameTxtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property NameCo() As String
            Get
                Return Me.nameCoField
            End Get
            Set
                Me.nameCoField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property City1() As String
            Get
                Return Me.city1Field
            End Get
            Set
                Me.city1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property City2() As String
            Get
                Return Me.city2Field
            End Get
            Set
                Me.city2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CityCode() As String
            Get
                Return Me.cityCodeField
            End Get
            Set
                Me.cityCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CitypCode() As String
            Get
                Return Me.citypCodeField
            End Get
            Set
                Me.citypCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property HomeCity() As String
            Get
                Return Me.homeCityField
            End Get
            Set
                Me.homeCityField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CityhCode() As String
            Get
                Return Me.cityhCodeField
            End Get
            Set
                Me.cityhCodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Chckstatus() As String
            Get
                Return Me.chckstatusField
            End Get
            Set
                Me.chckstatusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Regiogroup() As String
            Get
                Return Me.regiogroupField
            End Get
            Set
                Me.regiogroupField = value
            End Set
        End Property
        
        ''' <summary>
        ''' PostCode1 to PostCode3 and Pcode1Ext to Pcode3Ext are strings, so leading zeros survive
        ''' round trips. For example, "01234" stays "01234" rather than becoming 1234.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PostCode1() As String
            Get
                Return Me.postCode1Field
            End Get
            Set
                Me.postCode1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PostCode2() As String
            Get
                Return Me.postCode2Field
            End Get
            Set
                Me.postCode2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PostCode3() As String
            Get
                Return Me.postCode3Field
            End Get
            Set
                Me.postCode3Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Pcode1Ext() As String
            Get
                Return Me.pcode1ExtField
            End Get
            Set
                Me.pcode1ExtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Pcode2Ext() As String
            Get
                Return Me.pcode2ExtField
            End Get
            Set
                Me.pcode2ExtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Pcode3Ext() As String
            Get
                Return Me.pcode3ExtField
            End Get
            Set
                Me.pcode3ExtField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PoBox() As String
            Get
                Return Me.poBoxField
            End Get
            Set
                Me.poBoxField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DontUseP is an ordinary pass-through like its neighbours. Its name has no effect on
        ''' serialization.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DontUseP() As String
            Get
                Return Me.dontUsePField
            End Get
            Set
                Me.dontUsePField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PoBoxNum() As String
            Get
                Return Me.poBoxNumField
            End Get
            Set
                Me.poBoxNumField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PoBoxLoc() As String
            Get
                Return Me.poBoxLocField
            End Get
            Set
                Me.poBoxLocField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CityCode2() As String
            Get
                Return Me.cityCode2Field
            End Get
            Set
                Me.cityCode2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PoBoxReg() As String
            Get
                Return Me.poBoxRegField
            End Get
            Set
                Me.poBoxRegField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property PoBoxCty() As String
            Get
                Return Me.poBoxCtyField
            End Get
            Set
                Me.poBoxCtyField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Postalarea() As String
            Get
                Return Me.postalareaField
            End Get
            Set
                Me.postalareaField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Transpzone() As String
            Get
                Return Me.transpzoneField
            End Get
            Set
                Me.transpzoneField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Street() As String
            Get
                Return Me.streetField
            End Get
            Set
                Me.streetField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like DontUseP, DontUseS is still read and written whenever the element or the value is
        ''' present.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DontUseS() As String
            Get
                Return Me.dontUseSField
            End Get
            Set
                Me.dontUseSField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Streetcode() As String
            Get
                Return Me.streetcodeField
            End Get
            Set
                Me.streetcodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Streetabbr() As String
            Get
                Return Me.streetabbrField
            End Get
            Set
                Me.streetabbrField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property HouseNum1() As String
            Get
                Return Me.houseNum1Field
            End Get
            Set
                Me.houseNum1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property HouseNum2() As String
            Get
                Return Me.houseNum2Field
            End Get
            Set
                Me.houseNum2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property HouseNum3() As String
            Get
                Return Me.houseNum3Field
            End Get
            Set
                Me.houseNum3Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property StrSuppl1() As String
            Get
                Return Me.strSuppl1Field
            End Get
            Set
                Me.strSuppl1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property StrSuppl2() As String
            Get
                Return Me.strSuppl2Field
            End Get
            Set
                Me.strSuppl2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property StrSuppl3() As String
            Get
                Return Me.strSuppl3Field
            End Get
            Set
                Me.strSuppl3Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Location() As String
            Get
                Return Me.locationField
            End Get
            Set
                Me.locationField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Building() As String
            Get
                Return Me.buildingField
            End Get
            Set
                Me.buildingField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Floor() As String
            Get
                Return Me.floorField
            End Get
            Set
                Me.floorField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Roomnumber() As String
            Get
                Return Me.roomnumberField
            End Get
            Set
                Me.roomnumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Langu() As String
            Get
                Return Me.languField
            End Get
            Set
                Me.languField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Region is a legal property name in Visual Basic and is unrelated to the #Region
        ''' directive. The element is written as "Region".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Region() As String
            Get
                Return Me.regionField
            End Get
            Set
                Me.regionField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Sort1() As String
            Get
                Return Me.sort1Field
            End Get
            Set
                Me.sort1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Sort2() As String
            Get
                Return Me.sort2Field
            End Get
            Set
                Me.sort2Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property SortPhn() As String
            Get
                Return Me.sortPhnField
            End Get
            Set
                Me.sortPhnField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Addrorigin() As String
            Get
                Return Me.addroriginField
            End Get
            Set
                Me.addroriginField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Extension1() As String
            Get
                Return Me.extension1Field
            End Get
            Set
                Me.extension1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Extension2() As String
            Get
                Return Me.extension2Field
            End Get
            Set
                Me.extension2Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' Inside Zaddr1Val, the bare identifier TimeZone refers to this property rather than to
        ''' System.TimeZone. Code added to this class that needs the system type must qualify it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property TimeZone() As String
            Get
                Return Me.timeZoneField
            End Get
            Set
                Me.timeZoneField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Taxjurcode() As String
            Get
                Return Me.taxjurcodeField
            End Get
            Set
                Me.taxjurcodeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property AddressId() As String
            Get
                Return Me.addressIdField
            End Get
            Set
                Me.addressIdField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Remark() As String
            Get
                Return Me.remarkField
            End Get
            Set
                Me.remarkField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property LanguCrea() As String
            Get
                Return Me.languCreaField
            End Get
            Set
                Me.languCreaField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DefltComm() As String
            Get
                Return Me.defltCommField
            End Get
            Set
                Me.defltCommField = value
            End Set
        End Property
        
        ''' <summary>
        ''' TelNumber, TelExtens, FaxNumber and FaxExtens are strings, so a leading "+", spaces or
        ''' leading zeros are kept exactly as received.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property TelNumber() As String
            Get
                Return Me.telNumberField
            End Get
            Set
                Me.telNumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property TelExtens() As String
            Get
                Return Me.telExtensField
            End Get
            Set
                Me.telExtensField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property FaxNumber() As String
            Get
                Return Me.faxNumberField
            End Get
            Set
                Me.faxNumberField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property FaxExtens() As String
            Get
                Return Me.faxExtensField
            End Get
            Set
                Me.faxExtensField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property AddrGroup() As String
            Get
                Return Me.addrGroupField
            End Get
            Set
                Me.addrGroupField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Locco() As String
            Get
                Return Me.loccoField
            End Get
            Set
                Me.loccoField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Scacd() As String
            Get
                Return Me.scacdField
            End Get
            Set
                Me.scacdField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The explicit element name "Kunnr" separates the XML name from the property name.
        ''' Renaming CustomerNumber leaves the XML unchanged, but editing the string breaks the
        ''' match with incoming documents.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Kunnr", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CustomerNumber() As String
            Get
                Return Me.customerNumberField
            End Get
            Set
                Me.customerNumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' VendorNumber follows the same rule and is written and read under the element name
        ''' "Lifnr".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Lifnr", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property VendorNumber() As String
            Get
                Return Me.vendorNumberField
            End Get
            Set
                Me.vendorNumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' ExtendedPostalCode is bound to element "Zpstlz". Like the other postal codes, it is a
        ''' string, so its formatting and leading zeros are preserved.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Zpstlz", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ExtendedPostalCode() As String
            Get
                Return Me.extendedPostalCodeField
            End Get
            Set
                Me.extendedPostalCodeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' ZLIPS uses a different XML namespace from Zaddr1Val and Ztline. Moving a property between
    ''' these classes therefore changes the namespace of its enclosing element. Here some properties
    ''' keep their uppercase names as element names, while others map descriptive property names to
    ''' short uppercase element names.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:sap-com:document:sap:rfc:functions"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ZLIPS
        
        ''' <summary>
        ''' mANDTField through distributionChannelField are mostly strings. bRGEWField, lAENGField,
        ''' bREITField and hOEHEField are Decimal, start at 0 and are never Nothing.
        ''' </summary>
        Private mANDTField As String
        
        Private deliveryNumberField As String
        
        Private pOSNRField As String
        
        Private referenceDocumentField As String
        
        Private referenceItemField As String
        
        Private eanField As String
        
        Private kDMATField As String
        
        Private customerPurchaseOrderField As String
        
        Private customerPurchaseOrderDateField As String
        
        Private yourReferenceField As String
        
        Private lIFEXField As String
        
        Private lIFEXPOSField As String
        
        ''' <summary>
        ''' As a value type, this field starts at 0D and cannot record "no value". An absent element
        ''' and an explicit 0 look the same after deserialization.
        ''' </summary>
        Private bRGEWField As Decimal
        
        Private gEWEIField As String
        
        Private lAENGField As Decimal
        
        Private bREITField As Decimal
        
        Private hOEHEField As Decimal
        
        Private mEABMField As String
        
        Private iNCO1Field As String
        
        Private iNCO2Field As String
        
        Private billOfLadingNumberField As String
        
        Private materialGroupField As String
        
        Private sPARTField As String
        
        Private distributionChannelField As String
        
        ''' <summary>
        ''' No explicit name is given, so the element is "MANDT", exactly matching the property name
        ''' and its uppercase letters.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MANDT() As String
            Get
                Return Me.mANDTField
            End Get
            Set
                Me.mANDTField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The element name "VBELN" is set explicitly. DeliveryNumber can be renamed in code
        ''' without changing the XML, but the attribute string cannot.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("VBELN", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DeliveryNumber() As String
            Get
                Return Me.deliveryNumberField
            End Get
            Set
                Me.deliveryNumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' POSNR is a string, so an item value such as "000010" keeps its leading zeros. A numeric
        ''' type would turn it into 10 and change what gets written back.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property POSNR() As String
            Get
                Return Me.pOSNRField
            End Get
            Set
                Me.pOSNRField = value
            End Set
        End Property
        
        ''' <summary>
        ''' ReferenceDocument and ReferenceItem are bound to "VGBEL" and "VGPOS". Both stay strings,
        ''' so their values pass through with any padding intact.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("VGBEL", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ReferenceDocument() As String
            Get
                Return Me.referenceDocumentField
            End Get
            Set
                Me.referenceDocumentField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("VGPOS", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property ReferenceItem() As String
            Get
                Return Me.referenceItemField
            End Get
            Set
                Me.referenceItemField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Ean is read and written as element "EAN11". As a string, it keeps leading zero digits
        ''' that a numeric type would drop.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("EAN11", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Ean() As String
            Get
                Return Me.eanField
            End Get
            Set
                Me.eanField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property KDMAT() As String
            Get
                Return Me.kDMATField
            End Get
            Set
                Me.kDMATField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("BSTKD", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CustomerPurchaseOrder() As String
            Get
                Return Me.customerPurchaseOrderField
            End Get
            Set
                Me.customerPurchaseOrderField = value
            End Set
        End Property
        
        ''' <summary>
        ''' CustomerPurchaseOrderDate is bound to "BSTDK" and stored as text. No date format is
        ''' enforced here, so the value is whatever the sender supplied.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("BSTDK", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property CustomerPurchaseOrderDate() As String
            Get
                Return Me.customerPurchaseOrderDateField
            End Get
            Set
                Me.customerPurchaseOrderDateField = value
            End Set
        End Property
        
        ''' <summary>
        ''' YourReference maps to element "IHREZ" and is stored verbatim.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("IHREZ", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property YourReference() As String
            Get
                Return Me.yourReferenceField
            End Get
            Set
                Me.yourReferenceField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property LIFEX() As String
            Get
                Return Me.lIFEXField
            End Get
            Set
                Me.lIFEXField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property LIFEXPOS() As String
            Get
                Return Me.lIFEXPOSField
            End Get
            Set
                Me.lIFEXPOSField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlSerializer writes a Decimal in invariant culture, so 12.5 always becomes "12.5"
        ''' whatever the thread culture. Element text that cannot be parsed as a decimal makes
        ''' deserialization throw InvalidOperationException instead of leaving 0.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property BRGEW() As Decimal
            Get
                Return Me.bRGEWField
            End Get
            Set
                Me.bRGEWField = value
            End Set
        End Property
        
        ''' <summary>
        ''' GEWEI is a free string. Nothing in this class ties it to BRGEW or checks its value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property GEWEI() As String
            Get
                Return Me.gEWEIField
            End Get
            Set
                Me.gEWEIField = value
            End Set
        End Property
        
        ''' <summary>
        ''' LAENG, BREIT and HOEHE share the Decimal behaviour of BRGEW. Each is always written, as
        ''' 0 if never set, because no companion Specified member exists to suppress it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property LAENG() As Decimal
            Get
                Return Me.lAENGField
            End Get
            Set
                Me.lAENGField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property BREIT() As Decimal
            Get
                Return Me.bREITField
            End Get
            Set
                Me.bREITField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property HOEHE() As Decimal
            Get
                Return Me.hOEHEField
            End Get
            Set
                Me.hOEHEField = value
            End Set
        End Property
        
        ''' <summary>
        ''' MEABM is a plain string. This class does not link it to the Decimal members or validate
        ''' it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MEABM() As String
            Get
                Return Me.mEABMField
            End Get
            Set
                Me.mEABMField = value
            End Set
        End Property
        
        ''' <summary>
        ''' INCO1 and INCO2 are independent strings. Either may be set without the other, and both
        ''' are omitted from the output while Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property INCO1() As String
            Get
                Return Me.iNCO1Field
            End Get
            Set
                Me.iNCO1Field = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property INCO2() As String
            Get
                Return Me.iNCO2Field
            End Get
            Set
                Me.iNCO2Field = value
            End Set
        End Property
        
        ''' <summary>
        ''' BillOfLadingNumber is exchanged under element "BOLNR". The explicit name keeps the XML
        ''' stable if the property is renamed.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("BOLNR", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property BillOfLadingNumber() As String
            Get
                Return Me.billOfLadingNumberField
            End Get
            Set
                Me.billOfLadingNumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' MaterialGroup maps to element "MFRGR" and is stored as given.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("MFRGR", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property MaterialGroup() As String
            Get
                Return Me.materialGroupField
            End Get
            Set
                Me.materialGroupField = value
            End Set
        End Property
        
        ''' <summary>
        ''' SPART has no explicit name, so its element name is the property name "SPART".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property SPART() As String
            Get
                Return Me.sPARTField
            End Get
            Set
                Me.sPARTField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DistributionChannel is bound to "VTWEG", the last element in this class.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("VTWEG", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property DistributionChannel() As String
            Get
                Return Me.distributionChannelField
            End Get
            Set
                Me.distributionChannelField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Ztline shares the mixed-case namespace used by Zaddr1Val. Each instance carries a single
    ''' Tdline string together with its Tdname and Tdformat. Nothing links one instance to another,
    ''' so any grouping or line order depends on whatever collection holds them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4016"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:sap-com:document:sap:soap:functions:mc-style")>  _
    Public Class Ztline
        
        ''' <summary>
        ''' tdnameField, tdformatField and tdlineField start as Nothing, and each element is omitted
        ''' from the output until it is assigned.
        ''' </summary>
        Private tdnameField As String
        
        Private tdformatField As String
        
        Private tdlineField As String
        
        ''' <summary>
        ''' Tdname is written as element "Tdname", unqualified, just like the Zaddr1Val properties.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Tdname() As String
            Get
                Return Me.tdnameField
            End Get
            Set
                Me.tdnameField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Tdformat() As String
            Get
                Return Me.tdformatField
            End Get
            Set
                Me.tdformatField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Tdline stores its text without splitting or length checks. A long or multi-line value is
        ''' written as a single element exactly as assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property Tdline() As String
            Get
                Return Me.tdlineField
            End Get
            Set
                Me.tdlineField = value
            End Set
        End Property
    End Class
End Namespace
