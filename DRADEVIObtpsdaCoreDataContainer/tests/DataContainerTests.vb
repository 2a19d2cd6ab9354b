''' <summary>
''' Exercises the bean container end to end against one XML schema of a Device bean, with typed,
''' nested-bean and list properties, and a Person bean. LoadSchema writes that schema to disk and
''' loads it, and MakeDevice builds a fully populated Device that the later facts copy, compare,
''' serialise and encrypt. Round trips are checked with Bean.Equals, so they rely on it comparing
''' nested beans and list items by value. The machine-key and registry facts change values in a
''' registry kept under HOME.
''' </summary>
Public Class DataContainerTests

  Private Const SCHEMA As String =
    "<beans>" &
    "<bean name=""Device""><property name=""Key"" type=""string"" defaultvalue=""k0""/>" &
    "<property name=""Port"" type=""int"" defaultvalue=""80""/><property name=""Saved"" type=""bool"" defaultvalue=""true""/>" &
    "<property name=""Registered"" type=""datetime""/><property name=""Owner"" type=""bean"" beanName=""Person""/>" &
    "<property name=""Parts"" type=""list"" beanName=""Person""/></bean>" &
    "<bean name=""Person""><property name=""Name"" type=""string""/></bean>" &
    "</beans>"

  ' test.runsettings points HOME, and with it Mono's registry, at a folder of the tests' own.
  Private Shared Function TempFile(ByVal name As String) As String
    ' Every fact shares this folder, and several reuse the same names such as schema.xml and
    ' device.xml, so each one rewrites its files before reading them.
    Return Path.Combine(Environment.GetEnvironmentVariable("HOME"), name)
  End Function

  Private Shared Function LoadSchema() As BeansProxy
    Dim file As String = TempFile("schema.xml")
    IO.File.WriteAllText(file, SCHEMA)
    Return ProxyLoader.CreateIntance(file)
  End Function

  ' A device with a nested owner and two parts, every property set.
  Private Shared Function MakeDevice(ByVal proxy As BeansProxy) As Bean
    Dim device As Bean = BeanFactory.CreateInstanceByBeanName(proxy, "Device")
    ' The key holds XML-special characters, so the XML round trip also checks escaping and
    ' unescaping.
    device.SetValue("Key", "a<b&""c""")
    device.SetValue("Registered", New DateTime(2024, 5, 6, 7, 8, 9))
    device.GetValueAsBean("Owner").SetValue("Name", "Ann")
    Dim parts As ListProperty = CType(device.GetProperty("Parts"), ListProperty)
    For Each name As String In {"p1", "p2"}
      Dim part As Bean = BeanFactory.CreateInstanceByBeanName(proxy, "Person")
      part.SetValue("Name", name)
      parts.Add(part)
    Next
    Return device
  End Function

  <Fact>
  Public Sub SchemaFromFileAndFromCode()
    Dim proxy As BeansProxy = LoadSchema()
    Assert.Equal(2, proxy.BeanList.Length)
    ' Index 5 is the sixth property, which shows that property order follows the order of
    ' declaration in the schema.
    Assert.Equal("Parts", proxy.BeanList(0).PropertyInfo(5).Name)
    Assert.Equal("Person", proxy.BeanList(0).PropertyInfo(5).BeanName)

    Dim built As New BeanProxy With {.Name = "Built"}
    ' The fourth argument becomes the default value, which is why A reads back as 7 and B as x.
    built.AddProperty("A", "int", "c", "7", "label")
    built.AddProperty("B", "string", "c", "x", "label")
    Dim bean As Bean = BeanFactory.CreateInstanceByProxyObject(proxy, built)
    Assert.Equal(7, bean.GetValueAsInteger("A"))
    Assert.Equal("x", bean.GetValueAsString("B"))
    ' A schema file that does not exist gives Nothing rather than an exception.
    Assert.Null(ProxyLoader.LoadFromFile(TempFile("missing.xml"), New BeansProxy))
  End Sub

  <Fact>
  Public Sub FactoryMakesTypedPropertiesWithDefaults()
    Dim device As Bean = BeanFactory.CreateInstanceByBeanName(LoadSchema(), "Device")
    Assert.Equal("Device", device.Name)
    ' Cast(Of Object) turns the names into an object array so that Assert.Equal compares them item
    ' by item in schema order.
    Assert.Equal(New Object() {"Key", "Port", "Saved", "Registered", "Owner", "Parts"}, device.GetPropertyNames().Cast(Of Object).ToArray())
    Assert.Equal("k0", device.GetValueAsString("Key"))
    Assert.Equal(80, device.GetValueAsInteger("Port"))
    Assert.True(device.GetValueAsBoolean("Saved"))
    ' A datetime with no default reads as DateTime.MinValue.
    Assert.Equal(DateTime.MinValue, device.GetValueAsDateTime("Registered"))
    ' A bean property with a beanName is filled with a new instance of that bean when the Device
    ' is created.
    Assert.Equal("Person", device.GetValueAsBean("Owner").Name)
    Assert.Empty(CType(device.GetProperty("Parts"), ListProperty))
    ' An unknown bean name gives Nothing.
    Assert.Null(BeanFactory.CreateInstanceByBeanName(LoadSchema(), "Nope"))
  End Sub

  <Fact>
  Public Sub TypedReadsAndWrites()
    Dim device As Bean = BeanFactory.CreateInstanceByBeanName(LoadSchema(), "Device")
    Assert.True(device.SetValue("Port", "42"))
    Assert.Equal(42, device.GetValueAsInteger("Port"))
    Assert.Equal("42", device.GetValueAsString("Port"))
    ' Unknown names.
    Assert.False(device.SetValue("Nope", 1))
    Assert.Null(device.GetValue("Nope"))
    Assert.Null(device.GetProperty("Nope"))
    ' Typed getters return Integer.MinValue as a sentinel both for unknown names and, below, for
    ' properties of another type.
    Assert.Equal(Integer.MinValue, device.GetValueAsInteger("Nope"))
    Assert.False(device.GetValueAsBoolean("Nope"))
    ' Wrong type for the typed getter.
    Assert.Equal(Integer.MinValue, device.GetValueAsInteger("Key"))
    Assert.Equal(DateTime.MinValue, device.GetValueAsDateTime("Port"))
  End Sub

  <Fact>
  Public Sub SetValueRulesOfEachProperty()
    Dim int As New IntegerProperty("i", "", "5", "")
    ' Text that is not a whole number, including "undefined" and empty text, is refused and the
    ' old value of 5 is kept.
    Assert.False(int.SetValue("undefined"))
    Assert.False(int.SetValue(""))
    Assert.False(int.SetValue("4.5"))
    Assert.Equal(5, int.GetValue())

    Dim bool As New BoolProperty("b", "", "True", "")
    Assert.False(bool.SetValue("yes"))
    Assert.False(bool.SetValue(Nothing))
    Assert.True(CBool(bool.GetValue()))

    Dim str As New StringProperty("s", "", "x", "")
    ' A string property accepts "undefined" but stores it as an empty string.
    Assert.True(str.SetValue("undefined"))
    Assert.Equal("", str.GetValue())

    Dim dt As New DateTimeProperty("d", "", "2020-01-02", "")
    Assert.False(dt.SetValue("not a date"))
    Assert.Equal(New DateTime(2020, 1, 2), dt.GetValue())
    ' Empty text is accepted by a datetime property and resets it to DateTime.MinValue.
    Assert.True(dt.SetValue(""))
    Assert.Equal(DateTime.MinValue, dt.GetValue())

    Dim yn As New YesNoProperty("y", "", "", "")
    ' An empty default reads as no; "enable" maps to yes and "null" to undefined.
    Assert.Equal(YesNoProperty.YesNoEnum.no, yn.GetValue())
    yn.SetValue("enable")
    Assert.Equal(YesNoProperty.YesNoEnum.yes, yn.GetValue())
    yn.SetValue("null")
    Assert.Equal(YesNoProperty.YesNoEnum.undefined, yn.GetValue())

    Dim beanProp As New BeanProperty("o", "", "Person", Nothing)
    ' Bean and list properties refuse plain text and take only a list of beans.
    Assert.False(beanProp.SetValue("text"))
    Dim list As New ListProperty("l", "", "Person")
    Assert.False(list.SetValue("text"))
    Assert.True(list.SetValue(New List(Of Bean)))
    ' Nothing leaves an empty list, which Copy still reads.
    Assert.True(list.SetValue(Nothing))
    Assert.Empty(CType(list.Copy(), ListProperty))
  End Sub

  <Fact>
  Public Sub CopyIsDeepAndEqualsComparesValues()
    Dim proxy As BeansProxy = LoadSchema()
    Dim device As Bean = MakeDevice(proxy)
    ' Copy is deep, so edits to the copy's owner and parts must not reach the original.
    Dim copy As Bean = device.Copy()
    Assert.True(copy.Equals(device))

    copy.GetValueAsBean("Owner").SetValue("Name", "Bob")
    CType(copy.GetProperty("Parts"), ListProperty)(0).SetValue("Name", "changed")
    Assert.Equal("Ann", device.GetValueAsBean("Owner").GetValueAsString("Name"))
    Assert.Equal("p1", CType(device.GetProperty("Parts"), ListProperty)(0).GetValueAsString("Name"))
    Assert.False(copy.Equals(device))

    Dim other As Bean = device.Copy()
    other.SetValue("Port", 81)
    Assert.False(other.Equals(device))
    ' An empty nested bean compares too.
    other.SetValue("Owner", Nothing)
    Assert.True(other.Copy().Equals(other))
    Assert.False(device.Equals(other))
    ' Beans with different names are never equal.
    Assert.False(BeanFactory.CreateInstanceByBeanName(proxy, "Person").Equals(device))
  End Sub

  <Fact>
  Public Sub XmlFileReadsBackEqual()
    Dim proxy As BeansProxy = LoadSchema()
    Dim device As Bean = MakeDevice(proxy)
    Dim file As String = TempFile("device.xml")
    IO.File.WriteAllText(file, device.GetXml())
    Dim loaded As Bean = BeanLoader.LoadFromXml(file, proxy, "Device")
    Assert.True(loaded.Equals(device))
    Assert.Equal("a<b&""c""", loaded.GetValueAsString("Key"))
    ' A missing file, or one without the bean, gives Nothing.
    Assert.Null(BeanLoader.LoadFromXml(TempFile("missing.xml"), proxy, "Device"))
    ' A file that has no Device element gives Nothing.
    IO.File.WriteAllText(file, "<beans/>")
    Assert.Null(BeanLoader.LoadFromXml(file, proxy, "Device"))
  End Sub

  <Fact>
  Public Sub LoadXmlReadsWhatGetXmlWrites()
    Dim device As Bean = MakeDevice(LoadSchema())
    ' LoadXml replaces the name and properties of the Person instance with those in the XML, so it
    ' turns into a Device.
    Dim loaded As Bean = BeanFactory.CreateInstanceByBeanName(LoadSchema(), "Person")
    loaded.LoadXml(device.GetXml())
    Assert.Equal("Device", loaded.Name)
    Assert.True(loaded.Equals(device))
    Assert.Equal(2, CType(loaded.GetProperty("Parts"), ListProperty).Count)
    Assert.Equal("Ann", loaded.GetValueAsBean("Owner").GetValueAsString("Name"))

    ' AbstractProperty.LoadXml picks the concrete property class from the XML.
    Dim yn As AbstractProperty = AbstractProperty.LoadXml(New YesNoProperty("y", "", "yes", "").GetXml())
    Assert.IsType(Of YesNoProperty)(yn)
    Assert.Equal(YesNoProperty.YesNoEnum.yes, yn.GetValue())
    ' A bean property that holds Nothing reads back as Nothing.
    Assert.Null(AbstractProperty.LoadXml(New BeanProperty("o", "", "Person", Nothing).GetXml()).GetValue())
  End Sub

  <Fact>
  Public Sub PasswordRoundTrip()
    Dim proxy As BeansProxy = LoadSchema()
    Dim device As Bean = MakeDevice(proxy)
    Dim file As String = TempFile("pass.xml")
    Assert.True(BeanLoader.SaveWithAESByPassword(device, file, "secret"))
    Dim bin As String = TempFile("pass.bin")
    ' The save was given pass.xml but the load reads pass.bin, because the encrypted output goes
    ' to the .bin file of the same name. A wrong password gives Nothing instead of an exception.
    Assert.True(BeanLoader.LoadFromWithAESByPass(bin, proxy, "Device", "secret").Equals(device))
    Assert.Null(BeanLoader.LoadFromWithAESByPass(bin, proxy, "Device", "wrong"))
    Assert.Null(BeanLoader.LoadFromWithAESByPass(TempFile("missing.bin"), proxy, "Device", "secret"))
    ' A password of Nothing makes the save fail with False.
    Assert.False(BeanLoader.SaveWithAESByPassword(device, file, Nothing))
  End Sub

  <Fact>
  Public Sub MachineKeyRoundTrip()
    Dim proxy As BeansProxy = LoadSchema()
    Dim device As Bean = MakeDevice(proxy)
    Dim reg As New CRegistry("NIC")
    ' Removing the kept MAC makes the next save take the key from a network card.
    reg.DeleteValue("MAC")
    Dim file As String = TempFile("machine.xml")
    ' With no MAC kept, the key comes from the network card, which is then stored.
    Assert.True(BeanLoader.SaveWithAES(device, file))
    ' The stored value is the six bytes of a hardware address.
    Assert.Equal(6, CType(reg.GetValue("MAC"), Byte()).Length)
    Assert.True(BeanLoader.LoadFromWithAES(file, proxy, "Device").Equals(device))
    ' Even when nothing is written to it, opening the stream creates stream.bin next to the given
    ' .xml name.
    Using stream As Stream = BeanLoader.GetStreamWithAES(TempFile("stream.xml"))
      Assert.NotNull(stream)
    End Using
    Assert.True(IO.File.Exists(TempFile("stream.bin")))

    ' The key follows the MAC kept in the registry.
    Dim kept As Byte() = CType(reg.GetValue("MAC"), Byte())
    ' A different kept MAC gives a different key, so the file saved under the old one no longer
    ' loads. Finally puts the original bytes back so that later runs on this machine derive the
    ' same key.
    reg.SetValue("MAC", New Byte() {1, 2, 3, 4, 5, 6})
    Try
      Assert.Null(BeanLoader.LoadFromWithAES(file, proxy, "Device"))
    Finally
      reg.SetValue("MAC", kept)
    End Try
  End Sub

  <Fact>
  Public Sub EncryptAndDecryptFiles()
    Dim data As Byte() = Encoding.UTF8.GetBytes("<x>暗号 text</x>")
    Dim file As String = TempFile("crypt.bin")
    CCryptoControl.EncryptData(New MemoryStream(data), file, "key")
    ' The file holds ciphertext, not the plain bytes.
    Assert.NotEqual(data, IO.File.ReadAllBytes(file))
    Dim output As New MemoryStream
    CCryptoControl.DecryptFile(output, file, "key")
    Assert.Equal(data, output.ToArray())

    Dim byteKey As Byte() = {9, 8, 7}
    ' The byte-array overload has to round-trip in the same way as the string key.
    CCryptoControl.EncryptData(New MemoryStream(data), file, byteKey)
    output = New MemoryStream
    CCryptoControl.DecryptFile(output, file, New Byte() {9, 8, 7})
    Assert.Equal(data, output.ToArray())

    ' The Using block closes the encrypting stream before the file is read back.
    Using stream As Stream = CCryptoControl.GetEncryptedStream(file, Encoding.ASCII.GetBytes("k"))
      stream.Write(data, 0, data.Length)
    End Using
    Using reader As New StreamReader(CCryptoControl.GetDecryptedStream(file, Encoding.ASCII.GetBytes("k")))
      ' Non-ASCII characters have to survive encryption and the UTF-8 read.
      Assert.Equal("<x>暗号 text</x>", reader.ReadToEnd())
    End Using

    ' A wrong key, or a file that can't be written, throws.
    Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Sub() CCryptoControl.DecryptFile(New MemoryStream, file, "other"))
    ' The folder "missing" is never created, so the file cannot be written and both encrypt calls
    ' throw IOException.
    Dim unwritable As String = Path.Combine(TempFile("missing"), "crypt.bin")
    Assert.ThrowsAny(Of IOException)(Sub() CCryptoControl.EncryptData(New MemoryStream(data), unwritable, "key"))
    Assert.ThrowsAny(Of IOException)(Sub() CCryptoControl.EncryptDataOld(New MemoryStream(data), unwritable, byteKey))
  End Sub

  <Fact>
  Public Sub RegistryValuesAndSubKeys()
    Dim reg As New CRegistry("Tests")
    ' A value that is absent reads as Nothing and reports HasValue False.
    Assert.False(reg.HasValue("v"))
    Assert.Null(reg.GetValue("v"))
    reg.SetValue("v", "one")
    Assert.True(reg.HasValue("v"))
    Assert.Equal("one", reg.GetValue("v"))
    reg.DeleteValue("v")
    Assert.False(reg.HasValue("v"))

    ' Subkey paths are written in the same form as the path given to the CRegistry constructor.
    reg.CreateSubKey("Tests\Child")
    Dim child As New CRegistry("Tests\Child")
    child.SetValue("n", 3)
    Assert.Equal(3, child.GetValue("n"))
    reg.DeleteSubKey("Tests\Child")
    ' Deleting the subkey also removes its values, so the child's value is gone afterwards.
    Assert.False(child.HasValue("n"))
  End Sub

End Class
