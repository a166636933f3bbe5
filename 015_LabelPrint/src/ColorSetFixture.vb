''' <summary>
''' Builds lookup tables that map color names in one language to a fixed set of nineteen color
''' identifiers, with one table per language: default English, Dutch and French. Each call returns a
''' new Hashtable, so a caller such as Colorlink can hold or change its table without affecting
''' another. All keys are lowercase so that a lookup which lowercases its input first can match
''' them.
''' </summary>
Public Class ColorSetFixture
    'muss im Databasetype definiert worden sein
    Shared Function getColorSetDefault()
        ' Hashtable.Add throws on a repeated key, so every name within one set must be distinct.
        ' The values are the identifiers that all three sets share.
        Dim defaultColorSet As Hashtable = New Hashtable()
        defaultColorSet.Add("blue", "Blue")
        defaultColorSet.Add("brown", "Brown")
        defaultColorSet.Add("burgundy", "Burgundy")
        defaultColorSet.Add("gray", "Gray")
        defaultColorSet.Add("green", "Green")
        defaultColorSet.Add("lavender", "Lavender")
        defaultColorSet.Add("light blue", "LightBlue")
        defaultColorSet.Add("light brown", "LightBrown")
        defaultColorSet.Add("light gray", "LightGray")
        defaultColorSet.Add("light green", "LightGreen")
        defaultColorSet.Add("light orange", "LightOrange")
        defaultColorSet.Add("magenta", "Magenta")
        defaultColorSet.Add("mustard", "Mustard")
        defaultColorSet.Add("olive", "Olive")
        defaultColorSet.Add("orange", "Orange")
        defaultColorSet.Add("pink", "Pink")
        defaultColorSet.Add("purple", "Purple")
        defaultColorSet.Add("red", "Red")
        defaultColorSet.Add("yellow", "Yellow")
        Return defaultColorSet
    End Function
    Shared Function getColorSetDutch()
        Dim colorSet As Hashtable = New Hashtable()

        ' For example, a Colorlink holding this table answers getColor("Licht Blauw") by
        ' lowercasing it to "licht blauw" and returning "LightBlue".
        colorSet.Add("blauw", "Blue")
        colorSet.Add("bruin", "Brown")
        colorSet.Add("bordeau", "Burgundy")
        colorSet.Add("grijs", "Gray")
        colorSet.Add("groen", "Green")
        colorSet.Add("lavendel", "Lavender")
        colorSet.Add("licht blauw", "LightBlue")
        colorSet.Add("licht bruin", "LightBrown")
        colorSet.Add("licht grijs", "LightGray")
        colorSet.Add("licht groen", "LightGreen")
        colorSet.Add("licht oranje", "LightOrange")
        colorSet.Add("magenta", "Magenta")
        colorSet.Add("mosterd", "Mustard")
        colorSet.Add("olijfgroen", "Olive")
        colorSet.Add("oranje", "Orange")
        colorSet.Add("roze", "Pink")
        colorSet.Add("purper", "Purple")
        colorSet.Add("rood", "Red")
        colorSet.Add("geel", "Yellow")
        Return colorSet
    End Function
    Shared Function getColorSetFrench()
        Dim colorSet As Hashtable = New Hashtable()

        colorSet.Add("bleu", "Blue")
        colorSet.Add("brun", "Brown")
        ' The same key may appear in more than one language because each set is its own table.
        ' "bordeau" also appears in the Dutch set.
        colorSet.Add("bordeau", "Burgundy")
        colorSet.Add("gris", "Gray")
        colorSet.Add("vert", "Green")
        colorSet.Add("lavende", "Lavender")
        colorSet.Add("bleu clair", "LightBlue")
        colorSet.Add("brun clair", "LightBrown")
        colorSet.Add("gris clair", "LightGray")
        colorSet.Add("vert clair", "LightGreen")
        colorSet.Add("orange clair", "LightOrange")
        colorSet.Add("magenta", "Magenta")
        colorSet.Add("moutarde", "Mustard")
        colorSet.Add("vert olive", "Olive")
        colorSet.Add("orange", "Orange")
        colorSet.Add("rose", "Pink")
        colorSet.Add("violet", "Purple")
        colorSet.Add("rouge", "Red")
        colorSet.Add("jaune", "Yellow")
        Return colorSet
    End Function

End Class
