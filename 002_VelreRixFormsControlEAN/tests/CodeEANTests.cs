/*
 * Renders EAN-8, EAN-13, ISBN and five-digit addon codes through CodeEAN at 600 DPI, samples pixel
 * rows back into module strings and compares them with strings built from the digit tables.
 * Modules gives one digit's seven modules in a set, Ean13 chains guards, parity row and right
 * half, and Read samples module centres. A null bitmap from Render means rejected input.
 */
using System.Drawing;
using System.Linq;
using System.Text;
using VelreRix.Forms_Control_EAN;
using Xunit;

public class CodeEANTests
{
    // The standard's set A (left, odd parity) modules per digit; set B is set A inverted and
    // reversed, set C (right half) set A inverted.
    static readonly string[] SetA = { "0001101", "0011001", "0010011", "0111101", "0100011",
                                      "0110001", "0101111", "0111011", "0110111", "0001011" };
    /// <summary>
    /// Row n gives the sets of the six left digits after first digit n, which is encoded only by
    /// this choice.
    /// </summary>
    static readonly string[] FirstDigitSets = { "AAAAAA", "AABABB", "AABBAB", "AABBBA", "ABAABB",
                                                "ABBAAB", "ABBBAA", "ABABAB", "ABABBA", "ABBABA" };
    static readonly string[] Addon5Sets = { "BBAAA", "BABAA", "BAABA", "BAAAB", "ABBAA",
                                            "AABBA", "AAABB", "ABABA", "ABAAB", "AABAB" };

    static string Modules(char set, char digit)
    {
        string a = SetA[digit - '0'];
        string inverted = new string(a.Select(c => c == '0' ? '1' : '0').ToArray());
        // For digit 0: set A 0001101, set C 1110010, set B 0100111.
        return set == 'A' ? a : set == 'C' ? inverted : new string(inverted.Reverse().ToArray());
    }

    /// <summary>
    /// Expects 13 digits and yields 3+42+5+42+3 = 95 modules, the count the tests read.
    /// </summary>
    static string Ean13(string digits)
    {
        var sb = new StringBuilder("101");
        for (int i = 1; i < 7; i++)
            sb.Append(Modules(FirstDigitSets[digits[0] - '0'][i - 1], digits[i]));
        sb.Append("01010");
        for (int i = 7; i < 13; i++)
            sb.Append(Modules('C', digits[i]));
        return sb.Append("101").ToString();
    }

    // Reads n modules of 0.33 mm along a row; x and y in millimetres on the bitmap.
    static string Read(Bitmap bmp, float xMm, float yMm, int n)
    {
        float px = bmp.HorizontalResolution / 25.4f;
        var sb = new StringBuilder();
        for (int i = 0; i < n; i++)
            sb.Append(bmp.GetPixel((int)((xMm + (i + 0.5f) * 0.33f) * px), (int)(yMm * px)).R < 128 ? '1' : '0');
        return sb.ToString();
    }

    static Bitmap Render(string data, string addon = "")
    {
        // 600 matches the 600 DPI the size checks assume.
        var code = new CodeEAN { dataToEncode = data, addon = addon };
        return code.createCode(600);
    }

    [Fact]
    public void ChecksumEan13_WeighsOddPositionsThreeAndRejectsBadInput()
    {
        var code = new CodeEAN();
        // 4+0*3+1+2*3+3+4*3+5+6*3+7+8*3+9+0*3 = 89, so the check digit is 10-9 = 1.
        Assert.Equal(1, code.checksum_ean13("401234567890"));
        Assert.Equal(7, code.checksum_ean13("978030640615"));
        // A 13th digit is ignored: the given 9 is not checked, and 1 is still returned.
        Assert.Equal(1, code.checksum_ean13("4012345678909"));
        // Sum 4+2*3 = 10 gives 0, not 10.
        Assert.Equal(0, code.checksum_ean13("400000000002"));
        Assert.Equal(-1, code.checksum_ean13("40123456789"));
        Assert.Equal(-1, code.checksum_ean13("40123456789012"));
        Assert.Equal(-1, code.checksum_ean13("40123456789X"));
    }

    [Fact]
    public void ChecksumEan8_WeighsEvenPositionsThreeAndRejectsBadInput()
    {
        var code = new CodeEAN();
        Assert.Equal(7, code.checksum_ean8("5512345"));
        // An eighth digit is ignored as well.
        Assert.Equal(7, code.checksum_ean8("55123450"));
        Assert.Equal(0, code.checksum_ean8("5000005"));
        Assert.Equal(-1, code.checksum_ean8("551234"));
        Assert.Equal(-1, code.checksum_ean8("551234567"));
        Assert.Equal(-1, code.checksum_ean8("55123a5"));
    }

    [Fact]
    public void CreateCode_PicksTheLayoutFromTheInput()
    {
        // Sizes at 600 DPI with 5 mm margins, 0.33 mm modules, 26 mm bars and a 3.53 mm text line.
        Size ean8 = Render("5512345").Size, ean13 = Render("401234567890").Size;
        // Width (10 mm + 67*0.33 mm)*600/25.4 = 758.5, truncated to 758; height (10+26+3.53) mm
        // gives 933.
        Assert.Equal(new Size(758, 933), ean8);
        // EAN-13 bars start 3 mm further right (x 8 mm), so 44.35 mm gives 1047.
        Assert.Equal(new Size(1047, 933), ean13);
        Assert.Equal(ean8, Render("55123450").Size);
        Assert.Equal(ean13, Render("4012345678901").Size);

        // ISBN adds the caption line; the addon adds 47 modules and a gap.
        var isbn = new Size(1047, 1017);
        foreach (string data in new[] { "0-306-40615-2", "978-0-306-40615-7", "9780306406157", "9790000000001" })
            Assert.Equal(isbn, Render(data).Size);
        // The 437 extra pixels are 15.51 mm of addon plus a 3 mm gap, placing the addon at 8 +
        // 31.35 + 3 mm.
        Assert.Equal(new Size(1484, 1017), Render("0-306-40615-2", "52495").Size);
        // A four-digit addon is dropped without error, while a non-digit rejects the whole code.
        Assert.Equal(isbn, Render("0-306-40615-2", "5249").Size);
        Assert.Null(Render("0-306-40615-2", "5249X"));

        foreach (string data in new[] { "", "12345", "4012345678X01", "55-12345", "0-306-406-1", "0-306-40615-27" })
            Assert.Null(Render(data));
    }

    [Fact]
    public void Ean13_DrawsTheCharacterSetsOfEveryFirstDigit()
    {
        var code = new CodeEAN();
        for (int first = 0; first < 10; first++)
        {
            // Twelve consecutive digits wrapping at 10, so each first digit 0 to 9 gets its parity
            // row drawn.
            string data = new string(Enumerable.Range(first, 12).Select(d => (char)('0' + d % 10)).ToArray());
            string digits = data + code.checksum_ean13(data);
            Assert.Equal(Ean13(digits), Read(Render(data), 8, 7, 95));
        }
    }

    [Fact]
    public void Ean8_DrawsSetALeftAndSetCRight()
    {
        string expected = "101" + string.Concat("5512".Select(d => Modules('A', d))) + "01010"
                          + string.Concat("3457".Select(d => Modules('C', d))) + "101";
        // The check digit 7 comes from checksum_ean8.
        Assert.Equal(expected, Read(Render("5512345"), 5, 7, 67));
    }

    [Fact]
    public void Isbn_DrawsThe978CodeAndTheAddonParities()
    {
        // A dashed ISBN-10 becomes 978 + its first nine digits + the EAN-13 check digit.
        Assert.Equal(Ean13("9780306406157"), Read(Render("0-306-40615-2"), 8, 11.5f, 95));

        // 0000d weighs d by 3, so d = 0..9 reaches every parity row.
        for (int d = 0; d < 10; d++)
        {
            string addon = "0000" + d;
            // For example d = 4 gives row 2, BAABA.
            string sets = Addon5Sets[3 * d % 10];
            // Start pattern 1011, then five digits joined by 01: 4+35+8 = 47 modules.
            string expected = "1011" + string.Join("01", addon.Select((c, i) => Modules(sets[i], c)));
            Assert.Equal(expected, Read(Render("9780306406157", addon), 5 + 95 * 0.33f + 6, 15, 47));
        }
    }

    [Fact]
    public void Licence_StaysLockedWithTheProgramsKeys()
    {
        var code = new CodeEAN();
        // With these keys unlock fails, and the bit pattern methods return empty results.
        Assert.False(code.unlock("LXXXXX-XXXXX", "WSFC1-XXXX-XXXXXXXX"));
        Assert.Empty(code.bitpattern_ean13("4012345678901"));
        Assert.Empty(code.bitpattern_ean8("55123457"));
        Assert.Empty(code.bitpattern_addon5("52495"));

        // The half-transparent DEMO leaves grey pixels in the lower half of every bitmap.
        foreach (string data in new[] { "401234567890", "5512345", "0-306-40615-2" })
        {
            Bitmap bmp = Render(data);
            bool grey = false;
            for (int y = bmp.Height / 2; y < bmp.Height && !grey; y++)
                for (int x = 0; x < bmp.Width && !grey; x++)
                    grey = bmp.GetPixel(x, y).R > 64 && bmp.GetPixel(x, y).R < 192;
            Assert.True(grey, data);
        }
    }
}
