/*
 * Checks Veltalix's conversion wrappers: numbers to and from money text, lenient text parsing, hex
 * to colour and back, and the two date formats.
 */
using System;
using System.Drawing;
using Xunit;

public class HelperTests
{
    [Fact]
    public void MoneyTextReadsBackAsTheSameNumber()
    {
        // toMoney gives two decimals, so 1234.5 becomes "1234.50" and parses back to 1234.5.
        string money = Veltalix.Double.Source(1234.5).toMoney;
        Assert.Equal("1234.50", money);
        Assert.Equal(1234.5, Veltalix.String.Source(money).toDouble);
        // 1/3 ≈ 0.3333 is cut to two places.
        Assert.Equal("0.33", Veltalix.Double.Source(1.0 / 3).toMoney);
        Assert.Equal(12.25, (double)Veltalix.Double.Source("12.25"));
    }

    [Fact]
    public void EmptyOrNonNumericTextGivesZero()
    {
        // Empty, non-numeric or null text all convert to 0, and surrounding spaces are ignored.
        Assert.Equal(0, Veltalix.String.Source("").toDouble);
        Assert.Equal(0, ((Veltalix.String)"abc").toInteger);
        Assert.Equal(0, new Veltalix.String(null).toLong);
        Assert.Equal(42, Veltalix.String.Source(" 42 ").toInteger);
    }

    [Fact]
    public void HexGivesColourAndBack()
    {
        // Eight hex digits are read as ARGB, so the leading FF is alpha 255.
        Color c = Veltalix.Integer.SourceFromHex("FF3399CC").toColor;
        Assert.Equal(Color.FromArgb(255, 0x33, 0x99, 0xCC), c);
        Assert.Equal(0x7F, Veltalix.Integer.SourceFromHex("7F").toInteger);
        // toHex gives upper-case digits with no padding.
        Assert.Equal("A", ((Veltalix.Integer)10).toHex);
    }

    [Fact]
    public void DateFormats()
    {
        // Dates use year-month-day order, with a 24-hour time in the long form.
        var t = Veltalix.Time.Source(new DateTime(2026, 3, 4, 5, 6, 7));
        Assert.Equal("2026-03-04", t.toCommonFormatDateString);
        Assert.Equal("2026-03-04 05:06:07", t.toCommonFormatString);
    }
}
