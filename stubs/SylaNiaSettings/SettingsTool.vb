' Stand-in for the maker's separate settings tool ("SylaNia Settings.exe"), which cannot be had. It
' reads the property names that the add-in's Settings command wrote beside it and shows them,
' custom and standard apart.
Module SettingsTool

    Sub Main()
        Dim propertiesFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SylaNia3DProperties.xml")
        Dim properties = XElement.Load(propertiesFile).<Property>
        Dim form As New Form With {.Text = "SylaNia Settings", .Width = 480, .Height = 400}
        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        For Each custom As String In {"true", "false"}
            Dim names As New ListBox With {.Dock = DockStyle.Fill}
            names.Items.AddRange(properties.Where(Function(p) p.@Custom = custom).Select(Function(p) p.@Name).ToArray())
            Dim group As New GroupBox With {.Text = If(custom = "true", "Custom properties", "Standard properties"), .Dock = DockStyle.Fill}
            group.Controls.Add(names)
            layout.Controls.Add(group)
        Next
        form.Controls.Add(layout)
        Application.Run(form)
    End Sub

End Module
