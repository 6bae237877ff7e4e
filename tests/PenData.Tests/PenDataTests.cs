/*
 * Round-trips handwritten strokes. An STF text is converted to PGC by InkConverter, and the bytes
 * are read back through PenData, whose serial, brand, pages, strokes and samples are then checked.
 * Extract and an empty input stream are covered as well.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Evmetix.Live.InkConverter;
using Evmetix.nApdApi;
using Xunit;

public class PenDataTests
{
    const string Stf = "STF 1\nSERIAL AJX-1\nPAGE 1.128.0.3\nSTROKE 1700000000000 2\n0 10 20 100\n15 30 40 120\n"
        + "PAGE 1.128.0.4\nSTROKE 1700000001000 1\n0 5 6 90\nPAGE 1.128.0.3\nSTROKE 1700000002000 1\n0 7 8 80\n";

    static PenData Convert()
    {
        // The converted stream is disposed once its bytes have been copied out with ToArray.
        using (var pgc = InkConverter.ConvertStfToPgc11(new MemoryStream(Encoding.UTF8.GetBytes(Stf)), ConversionOptions.NoOptions, "Brand"))
            return new PenData(pgc.ToArray());
    }

    [Fact]
    public void StfConvertedToPgcIsReadBackWithItsPagesAndStrokes()
    {
        PenData data = Convert();
        Assert.Equal("AJX-1", data.PenSerial);
        Assert.Equal("Brand", data.PenBrand);
        Page[] pages = data.Pages.Cast<Page>().ToArray();
        Assert.Equal(new[] { "1.128.0.3", "1.128.0.4" }, pages.Select(p => p.PageAddress.ToString()));
        Assert.Equal(new uint[] { 2, 1 }, pages.Select(p => p.Strokes.Count));
        PenStroke first = pages[0].Strokes.GetItem(0);
        Assert.Equal(new[] { 10f, 30f }, first.StrokeSamples.Select(s => s.X));
        Assert.Equal(new[] { 100, 120 }, first.Force);
        // Duration is the offset of the last sample: 15 ms after the first sample at 0.
        Assert.Equal(15, first.Duration);
        Assert.Equal(1700000000000UL, first.StartTimeMilliseconds);
    }

    [Fact]
    public void ExtractKeepsOnlyTheGivenPage()
    {
        PenData part = Convert().Extract(new[] { new PageAddress("1.128.0.4") });
        Assert.Equal("1.128.0.4", part.Pages.GetItem(0).PageAddress.ToString());
        Assert.Equal(1u, part.Pages.Count);
        Assert.Equal(1u, new PenData(part.Stream).Pages.GetItem(0).Strokes.Count);
    }

    [Fact]
    public void EmptyStfStreamIsRefused()
    {
        // A zero-length stream is expected to throw ArgumentException.
        Assert.Throws<ArgumentException>(() => InkConverter.ConvertStfToPgc11(new MemoryStream()));
    }
}
