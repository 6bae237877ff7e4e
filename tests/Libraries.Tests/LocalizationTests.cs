/*
 * Tests LanguageManager on .dat language files written into a new temp folder for each test, made
 * in the constructor and removed in Dispose. The files give LOCALE_DESCRIPTION, FILE_VERSION and
 * quoted strings by key. The tests check which files count as languages for the version asked, how
 * printf-style markers, escapes and comments come out of GetString, that switching language raises
 * ChangeLanguage, and which bad input makes Initialize throw.
 */
using System;
using System.IO;
using Evmetix.LocalizationLibrary;
using Xunit;

public class LocalizationTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "lang-" + Guid.NewGuid().ToString("N"));

    public LocalizationTests() { Directory.CreateDirectory(_dir); }
    public void Dispose() { Directory.Delete(_dir, true); }

    void Write(string name, string text) { File.WriteAllText(Path.Combine(_dir, name), text); }

    [Fact]
    public void FolderIsReadLanguageSelectedAndStringFormatted()
    {
        // In the file GREETING holds %s, %d and a backslash-n; these come back as {0}, {1} and a
        // newline, so string.Format with "Ann" and 3 gives "Hello Ann, 3 pens\n". The trailing //
        // comment is dropped, and the doubled backslashes in FOLDER come back single.
        Write("en.dat", "# English\nLOCALE_DESCRIPTION \"1033\"\nFILE_VERSION \"2.0\"\nGREETING \"Hello %s, %d pens\\n\" // comment\nFOLDER \"C:\\\\new\\\\table at 100%\"\nQUOTE \"say \\\"hi\\\"\"\n");
        Write("es.dat", "LOCALE_DESCRIPTION \"3082\"\nFILE_VERSION \"2.0\"\nGREETING \"Hola %s\"\n");
        // FILE_VERSION 1.0 differs from the 2.0 given to Initialize, so only en.dat and es.dat are
        // counted, giving the 2 checked below.
        Write("old.dat", "LOCALE_DESCRIPTION \"1031\"\nFILE_VERSION \"1.0\"\n");
        var manager = new LanguageManager();
        int changes = 0;
        manager.ChangeLanguage += () => changes++;
        manager.Initialize(_dir, null, "2.0");

        Assert.Equal(2, manager.GetLanguagesAvailable().Length);
        manager.SelectDefaultLanguage();
        Assert.Equal("Hello Ann, 3 pens\n", string.Format(manager.GetString("GREETING"), "Ann", 3));
        Assert.Equal("C:\\new\\table at 100{0}", manager.GetString("FOLDER"));
        Assert.Equal("say \"hi\"", manager.GetString("QUOTE"));
        manager.SelectLanguage(3082);
        Assert.Equal("Hola {0}", manager.GetString("GREETING"));
        // A key that no file defines gives an empty string, not an exception.
        Assert.Equal("", manager.GetString("MISSING"));
        // The handler has been raised twice in all across Initialize and the two selections.
        Assert.Equal(2, changes);
    }

    [Fact]
    public void MalformedLineAndMissingFolderAreRefused()
    {
        // The string after BROKEN has no closing quote, so Initialize throws InvalidLine for the
        // whole folder.
        Write("bad.dat", "LOCALE_DESCRIPTION \"1033\"\nFILE_VERSION \"2.0\"\nBROKEN \"no closing quote\n");
        var manager = new LanguageManager();
        Assert.Throws<InvalidLine>(() => manager.Initialize(_dir, null, "2.0"));
        Assert.Throws<LanguageFolderWasntFound>(() => new LanguageManager().Initialize(Path.Combine(_dir, "none"), null, "2.0"));
    }

    [Fact]
    public void SlashStartsACommentOnlyWhenDoubled()
    {
        // A line starting with "//" is skipped, but a single '/' can begin a key, so "/ID" is read
        // as an ordinary entry.
        Write("en.dat", "LOCALE_DESCRIPTION \"1033\"\nFILE_VERSION \"2.0\"\n// a comment\n/ID \"slash id\"\n");
        var manager = new LanguageManager();
        manager.Initialize(_dir, null, "2.0");
        manager.SelectDefaultLanguage();
        Assert.Equal("slash id", manager.GetString("/ID"));
    }
}
