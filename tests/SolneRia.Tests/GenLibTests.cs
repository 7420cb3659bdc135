/*
 * Runs GenLib's XML, settings, conversion, encryption, SQL date, number-to-words, location and
 * quantity helpers against fixed inputs and temporary XML files, first on ordinary jobs and then
 * on rules and error paths. A module initializer fixes the default thread culture to en-GB before
 * any test runs, so every date and number expectation assumes day-month-year order and a dot
 * decimal point. Each test gets its own temporary directory, created when the class is built and
 * deleted with its contents when xUnit disposes it.
 */
using System;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using SolneRia;
using Xunit;

namespace SolneRia.Tests
{
    /// <summary>
    /// Setting DefaultThreadCurrentCulture rather than CurrentCulture reaches every thread whose
    /// culture was not set explicitly, which includes the threads xUnit runs tests on.
    /// </summary>
    static class Culture
    {
        // The program runs under en-GB (dates dd/MM/yyyy).
        [ModuleInitializer]
        internal static void Init() => CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("en-GB");
    }

    /// <summary>
    /// xUnit builds a new instance for each test, so each test writes into a fresh directory and
    /// Dispose removes it recursively.
    /// </summary>
    public class GenLibTests : IDisposable
    {
        readonly string dir = Directory.CreateTempSubdirectory("solneria").FullName;
        public void Dispose() => Directory.Delete(dir, true);

        /// <summary>
        /// Each call writes a new GUID-named file in the test directory, so tests never share or
        /// overwrite a file; the method's name hides System.IO.File, which is why the call inside
        /// it is fully qualified.
        /// </summary>
        string File(string xml)
        {
            string f = Path.Combine(dir, Guid.NewGuid() + ".xml");
            System.IO.File.WriteAllText(f, xml);
            return f;
        }

        /// <summary>
        /// Collapses runs of spaces and trims the ends of ConvertNumberToWords' output, so the
        /// expected strings need not copy its spacing.
        /// </summary>
        static string Words(double n) => GenLib.StrRemoveDblSpaces(GenLib.ConvertNumberToWords(n)).Trim();

        // Jobs

        [Fact]
        public void Xml_ReadsNodesAndAttribute_AndSetsAttributeAlsoOnNewNode()
        {
            string f = File("<Root><List><Item a=\"1\" b=\"x\"/><Item a=\"2\" b=\"y\"/></List></Root>");
            // One inner array per child of the matched node, holding the requested attributes in
            // the order their names are given.
            var nodes = GenLib.XmlGetDocNodes(f, "//List", new[] { "a", "b" });
            Assert.Equal(new[] { new[] { "1", "x" }, new[] { "2", "y" } }, nodes);
            Assert.Equal("y", GenLib.XmlGetAttValue(f, "//List/Item[@a='2']", "b"));

            GenLib.XmlSetAttValue(f, "//List/Item[@a='1']", "b", "z");
            // Setting an attribute that the node lacks adds it, and a path with no matching node
            // is expected to be readable afterwards through the same XPath.
            GenLib.XmlSetAttValue(f, "//List/Item[@a='1']", "c", "new");
            GenLib.XmlSetAttValue(f, "//Dims/Form1", "W", "300");
            Assert.Equal("z", GenLib.XmlGetAttValue(f, "//List/Item[@a='1']", "b"));
            Assert.Equal("new", GenLib.XmlGetAttValue(f, "//List/Item[@a='1']", "c"));
            Assert.Equal("300", GenLib.XmlGetAttValue(f, "//Dims/Form1", "W"));
            GenLib.XmlSetAttValue(f, "//List/Item[@a='3']", "b", "w");
            Assert.Equal("w", GenLib.XmlGetAttValue(f, "//List/Item[@a='3']", "b"));
        }

        [Fact]
        public void Settings_ReadWriteAndCheck()
        {
            string f = File("<Settings><General><LastUserName>bob</LastUserName></General></Settings>");
            Assert.Equal("bob", GenLib.GetSetting(f, "General", "LastUserName"));

            // An empty sub-key writes the key's own text; a non-empty one writes beneath it, and
            // two sub-keys under Grid/Cols both survive.
            GenLib.SaveSetting(f, "General", "LastUserName", "", "ann");
            GenLib.SaveSetting(f, "Grid", "Cols", "Width", "120");
            GenLib.SaveSetting(f, "Grid", "Cols", "Height", "20");
            Assert.Equal("ann", GenLib.GetSetting(f, "General", "LastUserName"));
            Assert.Equal("120", GenLib.GetSetting(f, "Grid", "Cols", "Width"));
            Assert.Equal("20", GenLib.GetSetting(f, "Grid", "Cols", "Height"));
            // General has no Cols element, and LastUserName has no Width beneath it, so both reads
            // fall back to the given default.
            Assert.Equal("none", GenLib.GetSetting(f, "General", "Cols", "Width", "none"));
            Assert.Equal("none", GenLib.GetSetting(f, "General", "LastUserName", "Width", "none"));

            // The spec lists name,default pairs separated by semicolons; a missing DefAcc element
            // is created with those attributes, here BankRate = 0.
            Assert.True(GenLib.CheckSettingItem(f, "//Settings", "DefAcc", "AccID,;BankRate,0"));
            Assert.Equal("0", GenLib.XmlGetAttValue(f, "//Settings/DefAcc", "BankRate"));
        }

        [Fact]
        public void StringPartsAndSafeConversions()
        {
            Assert.Equal("b", GenLib.StrPart("a,b,c", 2));
            Assert.Equal("c", GenLib.StrPart("a;b;c", 3, ";"));
            Assert.Equal(1.5, GenLib.SafeN("1.5"));
            // 2.6 becomes 3, so SafeInt rounds rather than truncates.
            Assert.Equal(3, GenLib.SafeInt("2.6"));
            Assert.Equal("12", GenLib.SafeS(12));
            Assert.True(GenLib.SafeBool("True"));
            // Any non-zero number counts as true, while a word such as "yes" does not.
            Assert.True(GenLib.SafeBool("2"));
            Assert.False(GenLib.SafeBool("0"));
            Assert.Equal("05/03/2024", GenLib.SafeDate(new DateTime(2024, 3, 5)));
            // The third argument is the output format, so 5 March 2024 read as dd/MM/yyyy comes
            // back as 2024.03.05.
            Assert.Equal("2024.03.05", GenLib.SafeDate("05/03/2024", "", "yyyy.MM.dd"));
            Assert.True(GenLib.IsDate("31/12/2024"));
            Assert.True(GenLib.IsNumeric("1,234.5"));
            Assert.Equal("", GenLib.IsZero("0.0"));
            Assert.Equal("5", GenLib.IsZero(5, "-"));
            // The separator here is a low quotation mark, not an ASCII comma, and keys match
            // whole: B gives 22, not the value of BB.
            Assert.Equal("22", GenLib.ExtractValue("A=1‚B=22‚BB=3", "B"));
            string s = " a, b, ";
            // Spaces and the given separator are trimmed from both ends, but inner ones stay.
            GenLib.FixStringEnds(ref s, ",");
            Assert.Equal("a, b", s);
            Assert.Equal("a b c", GenLib.StrRemoveDblSpaces("a    b  c"));
        }

        [Fact]
        public void EncryptThenDecrypt_GivesTextBack()
        {
            // A non-ASCII letter checks that the text's encoding survives the round trip.
            string enc = GenLib.Encrypt("Hello wörld", "12345678key");
            Assert.NotEqual("Hello wörld", enc);
            Assert.Equal("Hello wörld", GenLib.Decrypt(enc, "12345678key"));
        }

        [Fact]
        public void DBDateFormat_GivesConvertExpression()
        {
            // Style 103 is SQL Server's dd/mm/yyyy; with the time flag the text is rewritten as
            // yyyy-MM-dd HH:mm and style 20 is used.
            Assert.Equal(" convert(smalldatetime,'05/03/2024',103) ", GenLib.DBDateFormat("05/03/2024"));
            Assert.Equal(" convert(smalldatetime,'2024-03-05 14:07',20) ", GenLib.DBDateFormat("05/03/2024 14:07", true));
        }

        [Fact]
        public void ConvertNumberToWords_IntegerAndFraction()
        {
            Assert.Equal("twelve thousand three hundred forty-five", Words(12345));
            // The fraction is read as cents, and the dollars and cents words appear only when
            // there is one.
            Assert.Equal("one hundred twenty-three dollars and forty-five cents", Words(123.45));
        }

        [Fact]
        public void MinToHM_AndDistanceFormat()
        {
            Assert.Equal("02:05", GenLib.MinToHM(125));
            Assert.Equal("999 m", GenLib.DistanceFormat(999));
            Assert.Equal("1.5 km", GenLib.DistanceFormat(1500));
            // From 1000 m the value is shown in km to three decimals: 1234.5678 m gives 1.235 km.
            Assert.Equal("1.235 km", GenLib.DistanceFormat(1234.5678));
        }

        [Fact]
        public void Locations_ValidateMeasureAndParse()
        {
            Assert.True(GenLib.IsValidLocation(51.5, -0.12));
            Assert.True(GenLib.IsValidLocation("51.5,-0.12", ","));
            // London to Paris along the great circle: about 343.5 km.
            double d = GenLib.CalcDistance("51.5074,-0.1278", "48.8566,2.3522", ",");
            Assert.InRange(d, 343000, 344000);
            Assert.Equal(d, GenLib.CalcDistance(new LocationInfo(51.5074, -0.1278), new LocationInfo(48.8566, 2.3522)));
            // The distance is rounded to two decimals, and both overloads give the same value.
            Assert.Equal(Math.Round(d, 2), d);
            Assert.Equal(-1, GenLib.CalcDistance("91-0", "0-0"));
            // With the default minus separator, a part may carry its own minus sign.
            Assert.Equal(d, GenLib.CalcDistance("51.5074--0.1278", "48.8566-2.3522"));
            Assert.True(GenLib.IsValidLocation("-33.9-18.4"));
            // ToString joins latitude and longitude with a minus, so a negative longitude shows as
            // "--" and parses back unchanged.
            Assert.Equal("51.5--0.12", new LocationInfo(new LocationInfo(51.5, -0.12).ToString()).ToString());

            var li = new LocationInfo("51.5-0.12");
            Assert.True(li.IsAvailable);
            Assert.Equal("51.5-0.12", li.ToString());
        }

        [Fact]
        public void Quantities_SplitIntoMainSubSmall_AndBack()
        {
            // 12 packs a box, 10 pieces a pack: 7 boxes, 5 packs, 3 pieces.
            double q = GenLib.SetQty(7, 5, 3, 12, 10);
            // 7 + 5/12 + 3/(12 × 10) ≈ 7.441667, with sub-units as a share of the main unit.
            Assert.Equal(7 + 5 / 12.0 + 3 / 120.0, q, 10);
            Assert.Equal(new[] { 7.0, 5, 3 }, new[] { GenLib.GetQty(q, 12, 10, 1), GenLib.GetQty(q, 12, 10, 2), GenLib.GetQty(q, 12, 10, 3) });
            // Zero parts are left out of the text, as the later test with 7 boxes shows.
            Assert.Equal("7 box  ( 5 pack)  [ 3 pc] ", GenLib.GetQtyText(q, 12, 10, "box", "pack", "pc"));
        }

        // Rules and error paths

        [Fact]
        public void Xml_MissingFileNodeOrAttribute_GiveDefaults()
        {
            string f = File("<Root><List><Item a=\"1\"/></List></Root>");
            string none = Path.Combine(dir, "none.xml");
            // A missing file or attribute gives one row holding one empty string, not an empty
            // array.
            Assert.Equal(new[] { new[] { "" } }, GenLib.XmlGetDocNodes(none, "//List", new[] { "a" }));
            Assert.Equal(new[] { new[] { "" } }, GenLib.XmlGetDocNodes(f, "//List", new[] { "b" }));
            Assert.Equal("d", GenLib.XmlGetAttValue(none, "//List/Item", "a", "d"));
            Assert.Equal("d", GenLib.XmlGetAttValue(f, "//List/Item[@a='9']", "a", "d"));
            Assert.Equal("d", GenLib.XmlGetAttValue(f, "//List/Item", "b", "d"));
        }

        [Fact]
        public void Settings_MissingKeysGiveDefault_CheckKeepsExistingValues()
        {
            string f = File("<Settings><DefAcc><BankAcc AccID=\"7\"/></DefAcc><Other><Key>v</Key></Other></Settings>");
            Assert.Equal("d", GenLib.GetSetting(f, "Nope", "Key", "", "d"));
            Assert.Equal("d", GenLib.GetSetting(f, "DefAcc", "Nope", "", "d"));
            Assert.Equal("d", GenLib.GetSetting(f, "Other", "Key", "Sub", "d"));

            Assert.True(GenLib.CheckSettingItem(f, "//DefAcc", "BankAcc", "AccID,;BankRate,0"));
            Assert.Equal("7", GenLib.XmlGetAttValue(f, "//DefAcc/BankAcc", "AccID"));
            Assert.Equal("0", GenLib.XmlGetAttValue(f, "//DefAcc/BankAcc", "BankRate"));
            Assert.False(GenLib.CheckSettingItem(f, "//Missing", "X", ""));
        }

        [Fact]
        public void SafeConversions_BadInputGivesFallback()
        {
            Assert.Equal("", GenLib.StrPart("a,b", 3));
            Assert.Equal("", GenLib.StrPart(null, 1));
            Assert.Equal(0, GenLib.SafeN("x"));
            Assert.Equal(0, GenLib.SafeN(DBNull.Value));
            Assert.Equal(0, GenLib.SafeInt(null));
            Assert.Equal("", GenLib.SafeS(null));
            Assert.False(GenLib.SafeBool("yes"));
            Assert.False(GenLib.SafeBool(null));
            Assert.Equal("-", GenLib.SafeDate(DBNull.Value, "-"));
            Assert.Equal("?", GenLib.SafeDate("x", "?"));
            // Month 31 is impossible under dd/MM, so this date is refused.
            Assert.False(GenLib.IsDate("12/31/2024"));
            Assert.False(GenLib.IsDate(null));
            Assert.False(GenLib.IsNumeric("x"));
            Assert.Equal("", GenLib.ExtractValue("A=1‚AB=2", "B"));
        }

        [Fact]
        public void Decrypt_WithWrongKey_DoesNotGiveText()
        {
            string enc = GenLib.Encrypt("secret text", "12345678");
            // A wrong key or non-Base64 input gives an empty string instead of throwing, while a
            // four-character key makes Encrypt throw.
            Assert.Equal("", GenLib.Decrypt(enc, "87654321"));
            Assert.Equal("", GenLib.Decrypt("not base64", "12345678"));
            Assert.ThrowsAny<Exception>(() => GenLib.Encrypt("secret text", "1234"));
        }

        [Theory]
        [InlineData("5/3/2024", " convert(smalldatetime,'5/3/2024',103) ")]
        [InlineData("2024-03-05", " convert(smalldatetime,'05/03/2024',103) ")]
        [InlineData("not a date", "null")]
        public void DBDateFormat_ReadsEachSeparatorAndOrder(string text, string expected)
        {
            Assert.Equal(expected, GenLib.DBDateFormat(text));
        }

        [Fact]
        public void ConvertNumberToWords_EmptyGroupsAndRoundingFractions()
        {
            // Empty thousand groups are dropped, so 1001000 has no words for its zero hundreds.
            Assert.Equal("one million", Words(1000000));
            Assert.Equal("one million one thousand", Words(1001000));
            Assert.Equal("one hundred thousand", Words(100000));
            Assert.Equal("thirteen dollars and fifty cents", Words(13.5));
            Assert.Equal("seven dollars and seventy-five cents", Words(7.75));
            Assert.Equal("twenty-one", Words(21));
            Assert.Equal("fifteen", Words(15));
        }

        [Fact]
        public void Locations_OutOfBoundsOrMissing_AreRefused()
        {
            // Both bounds are inclusive: -90 and 180 pass, and 90.1 and -180.1 do not.
            Assert.True(GenLib.IsValidLocation(-90, 180));
            Assert.False(GenLib.IsValidLocation(90.1, 0));
            Assert.False(GenLib.IsValidLocation(0, -180.1));
            Assert.Equal(-1, GenLib.CalcDistance("a-0", "0-0"));
            Assert.Equal(-1, GenLib.CalcDistance(null, "0-0"));
            // A 0,0 end counts as missing, so the distance is -1.
            Assert.Equal(-1, GenLib.CalcDistance(new LocationInfo(0, 0), new LocationInfo(1, 1)));
            Assert.Equal("", new LocationInfo(100, 0).ToString());
        }

        [Fact]
        public void Quantities_SignPackOfOneAndExactSplits()
        {
            double q = GenLib.SetQty(7, 5, 3, 12, 10);
            // The sign carries onto each part: -q gives -5 packs.
            Assert.Equal(-5, GenLib.GetQty(-q, 12, 10, 2));
            // With no packs per box, level 1 returns the whole value 2.5; with 2 per box, the 0.5
            // left over makes 1 pack, and level 4 is out of range, giving 0.
            Assert.Equal(2.5, GenLib.GetQty(2.5, 0, 1, 1));
            Assert.Equal(1, GenLib.GetQty(2.5, 2, 1, 2));
            Assert.Equal(0, GenLib.GetQty(2.5, 2, 1, 4));
            Assert.Equal("7 box ", GenLib.GetQtyText(7, 12, 10, "box", "pack", "pc"));
            Assert.Equal("7 box  ( 5 pack) ", GenLib.GetQtyText(GenLib.SetQty(7, 5, 0, 12, 10), 12, 10, "box", "pack", "pc"));
            // Pieces per pack of 0 with no pieces adds nothing: 7 + 1/2 = 7.5.
            Assert.Equal(7.5, GenLib.SetQty(7, 1, 0, 2, 0));
        }
    }
}
