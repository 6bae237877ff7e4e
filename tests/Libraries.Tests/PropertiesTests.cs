/*
 * Exercises how PropertyProvider layers values from an admin XML file, a user XML file and coded
 * defaults. A test PropertyFactory points both sources at a per-test temp folder, which the
 * constructor creates and Dispose deletes. Load builds a fresh provider each time, so every call
 * re-reads whatever the files hold at that moment.
 */
using System;
using System.Collections.Generic;
using System.IO;
using MelnoRel;
using Xunit;

public class PropertiesTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "props-" + Guid.NewGuid().ToString("N"));

    /// <summary>
    /// Factory keeps the two sources it creates in Admin and User so that Save can write both back;
    /// InitializeDefaultProperties supplies the fallback for keys that neither file sets.
    /// </summary>
    class Factory : PropertyFactory
    {
        readonly string _dir;
        public XmlPropertySource Admin, User;
        public Factory(PropertyProvider provider, string dir) : base(provider) { _dir = dir; }
        public override PropertySource CreateAdminPropertiesSource() { return Admin = new XmlPropertySource(new FileInfo(Path.Combine(_dir, "admin.xml")), null); }
        public override PropertySource CreateUserPropertiesSource() { return User = new XmlPropertySource(new FileInfo(Path.Combine(_dir, "user.xml")), null); }
        public override void InitializeDefaultProperties(Dictionary<string, Property> properties)
        {
            properties.Add("SyncMode", new Property("SyncMode", "1", _providerToInitialize));
            properties.Add("Sound", new Property("Sound", "ok.wav", _providerToInitialize));
            // Locked is an AdminProperty, and the test expects its value to be saved to admin.xml
            // rather than user.xml.
            properties.Add("Locked", new AdminProperty("Locked", "0", _providerToInitialize));
            properties.Add("Extra", new Property("Extra", "None", _providerToInitialize));
        }
        public override void Save() { Admin.Save(); User.Save(); }
    }

    public PropertiesTests() { Directory.CreateDirectory(_dir); }
    public void Dispose() { Directory.Delete(_dir, true); }

    PropertyProvider Load()
    {
        var provider = new PropertyProvider();
        provider.Initialize(new Factory(provider, _dir), null);
        return provider;
    }

    [Fact]
    public void UserThenAdminThenDefaultAndSavedToTheUserFile()
    {
        // admin.xml sets SyncMode and Locked and user.xml sets only Sound, so each key exercises a
        // different layer.
        File.WriteAllText(Path.Combine(_dir, "admin.xml"), "<Properties><SyncMode>2</SyncMode><Locked>1</Locked></Properties>");
        File.WriteAllText(Path.Combine(_dir, "user.xml"), "<Properties><Sound>ding.wav</Sound></Properties>");
        var provider = Load();
        // SyncMode reads 2 from admin.xml rather than its default of 1.
        Assert.Equal(2, (int)provider.GetProperty("SyncMode"));
        Assert.Equal("ding.wav", (string)provider.GetProperty("Sound"));
        Assert.True(provider.GetProperty("Locked"));
        // Extra is in neither file, so it falls back to its default "None", which the test expects
        // to read as 0 when cast to int.
        Assert.Equal(0, (int)provider.GetProperty("Extra"));
        // A key with no default and no file value gives null rather than throwing.
        Assert.Null(provider.GetProperty("Unknown"));

        provider.SetProperty("SyncMode", 3);
        provider.SetProperty("Locked", false);
        // After saving, the ordinary property is written to user.xml and the admin one to
        // admin.xml; reloading then shows user.xml's 3 winning over admin.xml's 2.
        provider.SaveProperties();
        Assert.Contains("<SyncMode>3</SyncMode>", File.ReadAllText(Path.Combine(_dir, "user.xml")));
        Assert.Contains("<Locked>0</Locked>", File.ReadAllText(Path.Combine(_dir, "admin.xml")));
        Assert.Equal(3, (int)Load().GetProperty("SyncMode"));

        // With Locked no longer in admin.xml, its default value "0" comes back on the next load.
        File.WriteAllText(Path.Combine(_dir, "admin.xml"), "<Properties />");
        Assert.Equal("0", Load().GetProperty("Locked").Value);
    }

    [Fact]
    public void DependentPropertyIsEnabledOnlyWhenItsDependencyIsTrue()
    {
        File.WriteAllText(Path.Combine(_dir, "admin.xml"), "<Properties><Locked>0</Locked></Properties>");
        var provider = Load();
        var sound = provider.GetProperty("Sound");
        // DependOn ties Sound's Enabled state to Locked. Locked loads as 0, so Sound starts
        // disabled, and it follows the change to true without a reload.
        sound.DependOn(provider.GetProperty("Locked"));
        Assert.False(sound.Enabled);
        provider.SetProperty("Locked", true);
        Assert.True(sound.Enabled);
    }
}
