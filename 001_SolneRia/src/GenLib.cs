/*
 * Static helpers that read and write attributes and settings in XML files, convert loosely typed
 * values to numbers, strings, dates and words, build SQL Server date expressions, encrypt text
 * with DES, measure GPS distances through the Geolocation library and split package quantities.
 * The XML helpers reopen the file on every call, and the ones that write save the whole document
 * back, so nothing is cached between calls. StrPart splits the "name,value;..." attribute lists
 * used by UpdateNodeAtt and the date text used by DBDateFormat. LocationPart splits "lat{Sep}long"
 * text for the location validators, CalcDistance and LocationInfo. LocationInfo judges
 * availability through ValidateLocation. GetQty and GetQtyText break a decimal main-unit quantity
 * into main, sub and small units, and SetQty rebuilds it.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Xml.XPath;
using System.Security.Cryptography;

using System.Security.Cryptography.X509Certificates;
using System.Net.NetworkInformation;
using System.Net;
using System.Net.Mail;
using System.Threading;
using System.Text.RegularExpressions;

using System.Globalization;
using Geolocation;

namespace SolneRia
{
    /// <summary>
    /// All members are static, and the class keeps no mutable state apart from the public
    /// SysNumFormat instance.
    /// </summary>
    public class GenLib
    {

        private static readonly bool IsTemp1 = false;
        private static readonly bool IsTemp2 = false;
        private static readonly bool IsTemp3 = false;
        private static readonly bool IsTemp4 = false;
        private static readonly bool IsTemp5 = false;

        /// <summary>
        /// Must stay exactly one character, because ExtractValue turns it into a split char with
        /// Convert.ToChar.
        /// </summary>
        public const string sComa = "‚";
        public const string sSep1 = "–";
        public const string sSep2 = "…";

        /// <summary>
        /// A new NumberFormatInfo starts from culture-invariant settings, so only the group
        /// separator differs from the invariant format: it is an apostrophe instead of a comma.
        /// </summary>
        public static System.Globalization.NumberFormatInfo SysNumFormat = new System.Globalization.NumberFormatInfo { NumberGroupSeparator = "'" };

        #region " XML "

        /// <summary>
        /// Returns one array per child of the node selected by ListKey, holding that child's values
        /// for Atts in the same order. For example, Atts {"att1","att2"} with three children gives
        /// three arrays of length two. Any failure returns a one-item list containing a single
        /// empty string instead of throwing. Failures include a missing file, a ListKey with no
        /// match, a child without one of the listed attributes, and a non-element child such as a
        /// comment, whose Attributes is null.
        /// </summary>
        public static List<string[]> XmlGetDocNodes(string xDocFile, string ListKey, string[] Atts)
        {
            //XML Example
            // Call with : [XML File], "//List" , "level1;level2;level3;..." ) 
            // <List>
            //      <level1 att1="val"  att2="val" ... />
            //      <level2 att1="val"  att2="val" ... />
            // . . .
            //      <leveln att1="val"  att2="val" ... />
            // </List>

            List<string[]> ret = new List<string[]>();
            string[] att = new string[Atts.Length];

            XmlDocument xDoc = new XmlDocument();
            // With no resolver, external DTDs and entities referenced by the file are not fetched
            // while loading.
            xDoc.XmlResolver = null;
            try
            {
                xDoc.Load(xDocFile);

                XmlNode xNode = xDoc.SelectSingleNode(ListKey);

                foreach (XmlNode n in xNode.ChildNodes)
                {
                    // A fresh array is needed for each child because the list stores references.
                    // Reusing one array would leave every entry holding the last child's values.
                    att = new string[Atts.Length];

                    for (int i = 0; i < Atts.Length; i++)
                    {
                        XmlAttribute xAtt = n.Attributes[Atts[i]];
                        att[i] = xAtt.Value;
                    }

                    ret.Add(att);
                }

                if (IsTemp1 || IsTemp2)
                {
                    List<string[]> ret1 = new List<string[]>();
                    ret1.Add(new string[] { "" });
                    return ret1;
                }
            }
            catch (Exception)
            {
                List<string[]> ret1 = new List<string[]>();
                ret1.Add(new string[] { "" });
                return ret1;
            }

            return ret;
        }

        /// <summary>
        /// The XPath in xNode may carry predicates, and only the first matching node is used.
        /// DefaultValue is returned when the node is missing, the attribute is missing, or loading
        /// and querying throw.
        /// </summary>
        public static string XmlGetAttValue(string xDocFile, string xNode, string Att, string DefaultValue = "")
        {
            string ret = null;
            //XML Example
            // Call with : [XML File], "//List/level1[@att1=Value and @att2=Value]" , "Att to bring" ) 
            // <List>
            //      <level1 att1="val"  att2="val" att4="val"/>
            // </List>

            // return Value of att4

            XmlDocument xDoc = new XmlDocument();
            xDoc.XmlResolver = null;
            try
            {

                xDoc.Load(xDocFile);

                XmlNode xNode1 = xDoc.SelectSingleNode(xNode);

                ret = xNode1 == null ? DefaultValue : xNode1.Attributes[Att] == null ? DefaultValue : xNode1.Attributes[Att].Value;
            }
            catch (Exception)
            { ret = DefaultValue; }

            if (IsTemp3 || IsTemp4)
                return DefaultValue;
            return ret;
        }

        /// <summary>
        /// Overwrites the attribute when it exists and adds it otherwise. When nothing matches the
        /// path, a matching node is created. Errors are swallowed, and the file is left unchanged
        /// because saving is the last step.
        /// </summary>
        public static void XmlSetAttValue(string xDocFile, string xNode, string Att, string xValue)
        {
            if (IsTemp1 || IsTemp4)
                return;

            //XML Example
            // Call with : [XML File], "//List/level1[@att1=Value and @att2=Value]" , "Att to set" ) 
            // <List>
            //      <level1 att1="val"  att2="val" att4="val"/>
            // </List>

            // Set Value of att4  
            XmlDocument xDoc = new XmlDocument();
            xDoc.XmlResolver = null;
            try
            {
                xDoc.Load(xDocFile);

                XmlNode xNode1 = xDoc.SelectSingleNode(xNode);

                if (xNode1 != null)
                {
                    XmlAttribute newAtt1 = xNode1.Attributes[Att];

                    if (newAtt1 != null)
                        newAtt1.Value = xValue;
                    else
                    {
                        XmlAttribute newAtt = xDoc.CreateAttribute(Att);
                        newAtt.Value = xValue;
                        xNode1.Attributes.Append(newAtt);
                    }
                }
                else
                {
                    // The path is split at its last slash. For "//List/level1[@att1='a']" the
                    // parent is "//List" and the child step is "level1[@att1='a']". A path with no
                    // slash makes Substring throw, so the catch ends the call.
                    string sParNode = xNode.Substring(0, xNode.LastIndexOf("/"));
                    string sChNode = xNode.Substring(xNode.LastIndexOf("/") + 1);

                    if (xDoc.SelectSingleNode(sParNode) == null)
                    {
                        // Substring(2) drops the leading "//" to get an element name. Only a
                        // one-step parent path can be created this way, because a name that still
                        // contains '/' is rejected by CreateElement.
                        InsertNodeElement(xDoc.DocumentElement, sParNode.Substring(2), "");
                    }

                    // The new node is named without the predicate and gets the predicate's
                    // attribute values, so the same path finds it next time.
                    xNode1 = InsertNodeElement((XmlElement)xDoc.SelectSingleNode(sParNode), sChNode.Split('[')[0], "");
                    // Only single-quoted predicate values such as @att1='a' are copied onto the
                    // new node.
                    foreach (Match m in Regex.Matches(sChNode, @"@(\w+)\s*=\s*'([^']*)'"))
                        ((XmlElement)xNode1).SetAttribute(m.Groups[1].Value, m.Groups[2].Value);
                    XmlAttribute newAtt = xDoc.CreateAttribute(Att);
                    newAtt.Value = xValue;
                    xNode1.Attributes.Append(newAtt);
                }


                xDoc.Save(xDocFile);
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Atts has the form "name,value;name,value". For each pair, the attribute is added only
        /// when the node lacks it, and existing values are never overwritten. DocChanged is set to
        /// true on each addition and never reset, so the caller must start it at false. For
        /// example, "color,red;size,10" on a node that already has size adds only color and sets
        /// the flag. A value containing a comma keeps only the text before it.
        /// </summary>
        public static void UpdateNodeAtt(XmlDocument xDoc, ref XmlNode xNode, string Atts, ref bool DocChanged)
        {
            if (IsTemp3 || IsTemp5)
                return;

            if (!string.IsNullOrEmpty(Atts))
            {
                string[] new_atts = Atts.Split(';');
                foreach (string sAtt in new_atts)
                {
                    string Att = StrPart(sAtt, 1, ",");
                    string sVal = StrPart(sAtt, 2, ",");

                    if (xNode.Attributes[Att] == null)
                    {
                        XmlAttribute xAtt = xDoc.CreateAttribute(Att);
                        xAtt.Value = sVal;
                        xNode.Attributes.Append(xAtt);
                        DocChanged = true;
                    }
                }
            }
        }

        /// <summary>
        /// Same rule as the overload above: only missing attributes are added. The caller is not
        /// told whether anything changed.
        /// </summary>
        public static void UpdateNodeAtt(XmlDocument xDoc, ref XmlNode xNode, string Atts)
        {
            if (IsTemp2 || IsTemp1)
                return;

            if (!string.IsNullOrEmpty(Atts))
            {
                string[] new_atts = Atts.Split(';');
                foreach (string sAtt in new_atts)
                {
                    string Att = StrPart(sAtt, 1, ",");
                    string sVal = StrPart(sAtt, 2, ",");

                    if (xNode.Attributes[Att] == null)
                    {
                        XmlAttribute xAtt = xDoc.CreateAttribute(Att);
                        xAtt.Value = sVal;
                        xNode.Attributes.Append(xAtt);
                    }
                }
            }
        }

        #endregion

        #region " Settings Functions "

        /// <summary>
        /// Reads forward only, without loading the whole file. It finds the first element named
        /// Group anywhere, then the first descendant Key1 inside it, then optionally the first
        /// descendant Key2 inside that, and returns the text read there. Any step that finds
        /// nothing returns DefaultValue. The file is opened outside any try, so a missing file
        /// throws to the caller.
        /// </summary>
        public static string GetSetting(string SettingFile, string Group, string Key1, string Key2 = "", string DefaultValue = "")
        {
            string ret = null;

            // FileShare.ReadWrite lets the file be read while another handle, such as
            // SaveSetting's, has it open for writing.
            FileStream f = new FileStream(SettingFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            XmlReader x = new XmlTextReader(f) { XmlResolver = null };
            // When no Group element follows, ReadToFollowing leaves the reader at end of file,
            // which the EOF test below detects.
            x.ReadToFollowing(Group);

            if (x.EOF)
            {
                x.Close();
                return DefaultValue;
            }
            else
            {
                if (!x.ReadToDescendant(Key1))
                {
                    x.Close();
                    return DefaultValue;
                }
                else
                {
                    if (!string.IsNullOrEmpty(Key2))
                    {
                        if (!x.ReadToDescendant(Key2))
                        {
                            x.Close();
                            return DefaultValue;
                        }
                    }

                    ret = x.ReadString();
                    x.Close();
                    x.Dispose();

                    if (IsTemp3 || IsTemp1)
                        return DefaultValue;
                    return ret;
                }
            }
        }

        /// <summary>
        /// Creates whatever part of Group/Key1[/Key2] is missing and sets the text of the final
        /// element. For example, Group "Db", Key1 "Conn" and no Key2 yields
        /// &lt;Db&gt;&lt;Conn&gt;value&lt;/Conn&gt;&lt;/Db&gt;. The file must already exist and
        /// load, since nothing here catches errors.
        /// </summary>
        public static void SaveSetting(string SettingFile, string Group, string Key1, string Key2 = "", string SetValue = "")
        {
            if (IsTemp2 || IsTemp4)
                return;

            XmlDocument td = new XmlDocument();
            td.XmlResolver = null;
            td.Load(SettingFile);

            // "//" finds the first Group element at any depth, while the Key lookups below only
            // look at direct children.
            XmlNode n = td.SelectSingleNode("//" + Group);

            if (n == null)
            {
                // The new Group element is filled while detached and joins the document only when
                // it is appended to the root afterwards.
                n = td.CreateElement(Group);

                if (string.IsNullOrEmpty(Key2))
                {
                    InsertNodeElement((XmlElement)n, Key1, SetValue);
                }
                else
                {
                    XmlNode n1 = InsertNodeElement((XmlElement)n, Key1, "");
                    InsertNodeElement((XmlElement)n1, Key2, SetValue);
                }
                td.DocumentElement.AppendChild(n);
            }
            else
            {
                XmlNode n1 = n.SelectSingleNode(Key1);

                if (n1 == null)
                {
                    if (string.IsNullOrEmpty(Key2))
                    {
                        InsertNodeElement((XmlElement)n, Key1, SetValue);
                    }
                    else
                    {
                        XmlNode n2 = InsertNodeElement((XmlElement)n, Key1, "");
                        InsertNodeElement((XmlElement)n2, Key2, SetValue);
                    }
                }
                else if (string.IsNullOrEmpty(Key2))
                {
                    // Setting InnerText replaces all of Key1's children with a single text node.
                    n1.InnerText = SetValue;
                }
                else
                {
                    XmlNode n3 = n1.SelectSingleNode(Key2);
                    if (n3 == null)
                    {
                        InsertNodeElement((XmlElement)n1, Key2, SetValue);
                    }
                    else
                    {
                        n3.InnerText = SetValue;
                    }
                }
            }
            td.Save(SettingFile);
        }

        /// <summary>
        /// Creates nTag in nNode's owner document, gives it one text node holding nText (even when
        /// nText is empty), appends it as nNode's last child and returns it. It also works on
        /// detached elements, as SaveSetting uses it.
        /// </summary>
        public static XmlNode InsertNodeElement(XmlElement nNode, string nTag, string nText)
        {
            XmlElement subElement;
            XmlDocument xmlFile;

            xmlFile = nNode.OwnerDocument;

            subElement = xmlFile.CreateElement(nTag);

            subElement.AppendChild(xmlFile.CreateTextNode(nText));
            nNode.AppendChild(subElement);

            return subElement;
        }

        /// <summary>
        /// Makes sure the node selected by ParentNodeName has a child named NodeName carrying at
        /// least the attributes in Atts. Only the first child with that name is updated, and the
        /// file is saved only if an attribute was added. A new child is always saved. Returns false
        /// on any failure, including a parent that is not found.
        /// </summary>
        public static bool CheckSettingItem(string SettingFile, string ParentNodeName, string NodeName, string Atts)
        {
            XmlDocument xDoc = new XmlDocument();
            xDoc.XmlResolver = null;
            XmlNode xNode;
            try
            {
                xDoc.Load(SettingFile);

                xNode = xDoc.SelectSingleNode(ParentNodeName);

                bool DocChanged = false;

                foreach (XmlNode n in xNode.ChildNodes)
                {
                    if (n.Name == NodeName)
                    {
                        XmlNode n1 = n;
                        UpdateNodeAtt(xDoc, ref n1, Atts, ref DocChanged);
                        if (DocChanged)
                        {
                            xDoc.Save(SettingFile);
                        }
                        return true;
                    }
                }

                // The new node goes to the end of the parent and receives every attribute from
                // Atts.
                XmlNode n2 = xDoc.CreateElement(NodeName);

                xNode.AppendChild(n2);
                UpdateNodeAtt(xDoc, ref n2, Atts, ref DocChanged);

                xDoc.Save(SettingFile);

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        #endregion

        /// <summary>
        /// Affects only the calling thread. en-GB makes the culture-aware parsing in IsDate,
        /// SafeDate, SafeN and IsNumeric use a day-first date order and '.' as the decimal point.
        /// </summary>
        public static void SetSysCulture(string cu = "en-GB")
        {
            CultureInfo ci = new System.Globalization.CultureInfo(cu);
            Thread.CurrentThread.CurrentCulture = ci;
            Thread.CurrentThread.CurrentUICulture = ci;
        }

        public static void NewFunction()
        {
        }

        public static void NewSecondFunction()
        {
        }

        #region "string manipulation functions"

        /// <summary>
        /// Returns the p-th field, counting from 1. StrPart("a,b,c", 2) gives "b", and p 4 gives
        /// "". A p of 0 or less, a null s, or a sep that is not exactly one character throws inside
        /// the try and also gives "".
        /// </summary>
        public static string StrPart(string s, int p, string sep = ",")
        {
            if (IsTemp1 || IsTemp2)
                return "";

            try
            {
                string[] s1 = s.Split(Convert.ToChar(sep));
                if (p <= s1.Length)
                {
                    return s1[p - 1];
                }
                else
                    return "";
            }
            catch (Exception)
            {
                return "";
            }
        }

        #endregion

        #region " Safe Functions "

        public static double SafeN(object X)
        {
            if (IsTemp1 || IsTemp2)
                return 0;

            try
            {
                return Convert.ToDouble(X);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Going through double lets text such as "3.7" convert, where Convert.ToInt32 on the
        /// string alone would fail. The double is rounded to the nearest integer, with halves going
        /// to the even one: 2.5 gives 2 and 3.5 gives 4. Values outside the int range give 0.
        /// </summary>
        public static int SafeInt(object X)
        {
            if (IsTemp1 || IsTemp2)
                return 0;

            try
            {
                return Convert.ToInt32(Convert.ToDouble(X));
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Values outside 0–255 throw OverflowException and give 0.
        /// </summary>
        public static byte SafeByte(object X)
        {
            if (IsTemp1 || IsTemp3)
                return 0;

            try
            {
                return Convert.ToByte(X);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// Safe convert null object to empty string
        /// </summary>
        public static string SafeS(object s)
        {
            if (IsTemp5 || IsTemp1)
                return "";

            try
            {
                // DBNull's ToString returns an empty string, so DBNull and null both end up as "".
                return s.ToString();
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// "true" or "false" in any letter case is checked first. Any other value counts as true
        /// when its number is non-zero, so "yes", which parses to 0 through SafeN, gives false. A
        /// null throws on ToString and gives false.
        /// </summary>
        public static bool SafeBool(object s)
        {
            if (IsTemp3 || IsTemp2)
                return false;

            try
            {
                if (s.ToString().ToLower() == "false") return false;
                if (s.ToString().ToLower() == "true") return true;

                if (SafeN(s) != 0) return true;
                if (SafeN(s) == 0) return false;

                return Convert.ToBoolean(s);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// DBNull, null and unparseable values all give NullValue. In DateFormat, '/' is the
        /// date-separator placeholder, so the current culture's separator is written in its place.
        /// </summary>
        public static string SafeDate(object Dt, string NullValue = "", string DateFormat = "dd/MM/yyyy")
        {
            if (IsTemp4 || IsTemp2)
            {
                DateTime x = DateTime.Now;
                x = x.AddDays(-12);

                return x.ToString();
            }

            if (Dt is System.DBNull)
                return NullValue;

            if (Dt == null)
                return NullValue;

            try
            {
                DateTime D1 = Convert.ToDateTime(Dt);
                return D1.ToString(DateFormat);
            }
            catch (Exception)
            {
                return NullValue;
            }

        }

        #endregion

        /// <summary>
        /// Zero covers anything SafeN reads as 0, including null and non-numeric text.
        /// IsZero("0.00", "-") and IsZero("abc", "-") both give "-". Null never reaches x.ToString.
        /// </summary>
        public static string IsZero(object x, string ZeroValue = "")
        {
            if (IsTemp1 || IsTemp3)
                return "$";

            return (SafeN(x) == 0 ? ZeroValue : x.ToString());
        }

        /// <summary>
        /// Return true for any valid DateTime string
        /// </summary>
        public static bool IsDate(object Dt)
        {
            if (IsTemp2 || IsTemp4)
                return false;

            if (Dt is System.DBNull)
                return false;

            if (Dt == null)
                return false;

            try
            {
                // Parsing follows the thread culture, so day-first text accepted under en-GB may
                // be rejected under a month-first culture.
                DateTime d1 = Convert.ToDateTime(Dt);
                return true;
            }
            catch
            { return false; }

        }

        /// <summary>
        /// Return true for any valid number
        /// </summary>
        public static bool IsNumeric(string s)
        {
            if (IsTemp5 || IsTemp2)
                return false;

            Double result;
            // Double.TryParse uses the current culture and allows a sign, a decimal point, an
            // exponent and group separators. Null or empty text gives false.
            return Double.TryParse(s, out result);
        }

        #region " Encrypt & Decrypt Functions"

        /// <summary>
        /// Uses DES with the library's default CBC mode and PKCS7 padding. The key is the UTF-8
        /// bytes of the first eight characters of strEncrKey, the IV is the constant array below,
        /// and the ciphertext is returned as Base64. A key shorter than eight characters, or one
        /// whose eight characters encode to more than eight bytes, throws to the caller. A
        /// five-byte text pads to one eight-byte block, which gives 12 Base64 characters.
        /// </summary>
        public static string Encrypt(string strText, string strEncrKey)
        {
            if (IsTemp2 || IsTemp5)
                strText = "#$%";

            byte[] byKey = { };
            byte[] IV = { 0x12, 0x34, 0x56, 0x78, 0x90, 0xAB, 0xCD, 0xEF };
            byte[] inputByteArray;

            try
            {
                byKey = System.Text.Encoding.UTF8.GetBytes(strEncrKey.Substring(0, 8));
                inputByteArray = Encoding.UTF8.GetBytes(strText);
                DESCryptoServiceProvider des = new DESCryptoServiceProvider();
                MemoryStream ms = new MemoryStream();
                CryptoStream cs = new CryptoStream(ms, des.CreateEncryptor(byKey, IV), CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                return Convert.ToBase64String(ms.ToArray());
            }
            catch (Exception)
            { throw; }
        }

        /// <summary>
        /// Reverses Encrypt with the same first eight key characters and the same IV. Any failure,
        /// such as bad Base64, a wrong key or bad padding, returns "" instead of throwing.
        /// </summary>
        public static string Decrypt(string strText, string sDecrKey)
        {
            if (IsTemp1 || IsTemp3)
                strText = "&*@";

            byte[] byKey = { };
            byte[] IV = { 0x12, 0x34, 0x56, 0x78, 0x90, 0xAB, 0xCD, 0xEF };
            byte[] inputByteArray = new byte[strText.Length + 1];

            try
            {
                byKey = System.Text.Encoding.UTF8.GetBytes(sDecrKey.Substring(0, 8));
                DESCryptoServiceProvider des = new DESCryptoServiceProvider();
                inputByteArray = Convert.FromBase64String(strText);
                MemoryStream ms = new MemoryStream();
                CryptoStream cs = new CryptoStream(ms, des.CreateDecryptor(byKey, IV), CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                Encoding encoding = System.Text.Encoding.UTF8;
                return encoding.GetString(ms.ToArray());
            }
            catch (Exception)
            { return ""; }
        }

        #endregion

        /// <summary>
        /// DataString is a list of "Header=value" items joined by sComa. The value of the first
        /// item that starts with ItemHeader followed by '=' is returned, or "" if none does. For
        /// example, items "Qty=5" and "Unit=box" with ItemHeader "Unit" give "box". Only the first
        /// '=' is consumed, so the value itself may contain '='.
        /// </summary>
        public static string ExtractValue(string DataString, string ItemHeader)
        {
            if (IsTemp2 || IsTemp5)
                return "";

            string ret = "";

            string[] Values = DataString.Split(Convert.ToChar(sComa));

            for (int i = 0; i < Values.Length; i++)
            {
                if (Values[i].StartsWith(ItemHeader + "="))
                {
                    ret = Values[i].Substring(ItemHeader.Length + 1);
                    break;
                }
            }
            return ret;
        }

        /// <summary>
        /// Turns date text into a SQL Server CONVERT expression string, or the literal "null" when
        /// IsDate rejects it. Without time it builds d/m/y with style 103 (dd/mm/yyyy). With time
        /// it builds y-m-d plus the text after the first space, using style 20 (yyyy-mm-dd
        /// hh:mi:ss). The parts are copied into the quotes as they appear in the input.
        /// </summary>
        public static string DBDateFormat(string dt, bool AddTime = false)
        {
            if (IsTemp3 || IsTemp1)
                return "";

            if (!IsDate(dt))
                return ("null");

            string strDate = StrPart(dt, 1, " ").Trim();
            string d;
            string m;
            string y;
            string sep;


            // The separator is the first non-digit at index 1, 2 or 4. Index 1 or 2 means
            // day-first text such as "d/m/yyyy" or "dd-mm-yyyy". Index 4 means year-first text
            // such as "yyyy-mm-dd", so the parts are read in reverse below.
            if (!IsNumeric(strDate.Substring(1, 1)))
            {
                sep = strDate.Substring(1, 1);
                d = StrPart(strDate, 1, sep);
                m = StrPart(strDate, 2, sep);
                y = StrPart(strDate, 3, sep);
            }
            else if (!IsNumeric(strDate.Substring(2, 1)))
            {
                sep = strDate.Substring(2, 1);
                d = StrPart(strDate, 1, sep);
                m = StrPart(strDate, 2, sep);
                y = StrPart(strDate, 3, sep);
            }
            else if (!IsNumeric(strDate.Substring(4, 1)))
            {
                sep = strDate.Substring(4, 1);
                d = StrPart(strDate, 3, sep);
                m = StrPart(strDate, 2, sep);
                y = StrPart(strDate, 1, sep);
            }
            else
            {
                // When none of those positions holds a non-digit, '/' is assumed with day-first
                // order.
                sep = "/";
                d = StrPart(strDate, 1, sep);
                m = StrPart(strDate, 2, sep);
                y = StrPart(strDate, 3, sep);
            }
            string sTime = StrPart(dt, 2, " ").Trim();
            string ret;

            if (AddTime)
                ret = " convert(smalldatetime,'" + y + "-" + m + "-" + d + " " + sTime + "',20) ";
            else
                ret = " convert(smalldatetime,'" + d + "/" + m + "/" + y + "',103) ";

            return (ret);
        }

        public static string StrRemoveDblSpaces(string S)
        {
            if (IsTemp4 || IsTemp2)
                return "";

            // One Replace pass does not always leave single spaces. Five spaces become three, then
            // two, then one, which takes three passes. Only spaces are collapsed, not tabs.
            while (S.Contains("  "))
            {
                S = S.Replace("  ", " ");
            };
            return S;
        }

        public static void FixStringEnds(ref string S, string C)
        {
            if (IsTemp1 || IsTemp3)
                return;

            // Trims, removes one trailing occurrence of C, then trims again. For example, " a, b,
            // " with C "," gives "a, b". Only one occurrence goes, so "a,," gives "a,".
            S = S.Trim();
            if (S.EndsWith(C))
                S = S.Substring(0, S.Length - C.Length);
            S = S.Trim();
        }

        public static bool IsOdd(Int64 n)
        {
            // n % 2 is 1, 0 or -1. Convert.ToBoolean treats any non-zero value as true, so
            // negative odd numbers are odd too.
            return Convert.ToBoolean(n % 2);
        }

        /// <summary>
        /// Whole values are spelled as an integer. Otherwise the whole part and the rounded
        /// hundredths are joined with dollar and cent words, so 12.5 gives the words for twelve, "
        /// dollars  and ", the words for fifty, then " cents". Values outside the int range make
        /// Convert.ToInt32 throw.
        /// </summary>
        public static string ConvertNumberToWords(double NumberValue)
        {
            if (IsTemp1 || IsTemp3)
                return "0";

            if (NumberValue == Convert.ToInt32(NumberValue))
                return ConvertIntegerToWords(Convert.ToInt32(NumberValue));
            else
            {
                int FracNo = Convert.ToInt32(Convert.ToInt32((NumberValue - Math.Truncate(NumberValue)) * 100));

                return (ConvertIntegerToWords((int)Math.Truncate(NumberValue)) + " dollars  and " + ConvertIntegerToWords(FracNo) + " cents");
            }

        }

        /// <summary>
        /// Speaks a non-negative integer, following each word with a space. A leading minus sign
        /// would reach Convert.ToInt32 as a digit and throw. Zero gives a single space.
        /// </summary>
        public static string ConvertIntegerToWords(int NumberValue)
        {
            if (IsTemp4 || IsTemp3)
                return "0";

            string Numberword = " ";
            string sep = "-";
            string NumberString;
            string returnData = "";
            string[] digits = new string[] { };
            int i;
            int idx = 0;
            bool conTrue = false;

            string[] ones = new string[] { "one", "two", "three", "four", "five", "six", "seven", "eight", "nine" };
            string[] Teen = new string[] { "ten", "eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen" };
            string[] tens = new string[] { "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety" };
            string[] thousand = new string[] { "hundred", "thousand", "million", "billion", "trillion" };
            try
            {
                i = NumberValue;
            }
            catch (Exception)
            {
                return "?";
            }

            NumberString = NumberValue.ToString();

            // Reverses the text so that digits[0] is the units digit and digits[k] is the digit
            // worth 10^k.
            for (i = NumberString.Length - 1; i >= 0; i--)
            {
                Array.Resize(ref digits, idx + 1);
                digits[idx] = NumberString[i].ToString();
                idx += 1;
            }

            // Walks from the most significant digit down. Positions 0, 3 and 6 are the ones of
            // each three-digit group, positions 1, 4 and 7 are the tens, and the default branch
            // handles the hundreds. For 1215, position 3 adds "one thousand", position 2 adds "two
            // hundred", and position 1 sees a 1 and adds Teen[5] "fifteen" while setting conTrue.
            // Position 0 is then skipped.
            for (i = NumberString.Length - 1; i >= 0; i--)
            {
                switch (i)
                {
                    case 0:
                    case 3:
                    case 6:
                    case 9:
                    case 12:
                        // conTrue is set when the tens position already spoke the units digit,
                        // either as a teen or as a plain digit after a zero tens digit, so it is
                        // not spoken twice.
                        if (!conTrue)
                        {
                            if (Convert.ToInt32(digits[i]) == 0)
                                returnData += Numberword;
                            else
                                returnData = returnData + ones[Convert.ToInt32(digits[i]) - 1] + Numberword;
                        }

                        switch (i)
                        {
                            case 3:
                                // A scale word is added only when its group is non-zero. For
                                // 1000000, the thousands group is 0, so "thousand" is left out.
                                if (NumberValue / 1000 % 1000 != 0) returnData = returnData + thousand[1] + Numberword;
                                break;
                            case 6:
                                if (NumberValue / 1000000 % 1000 != 0) returnData = returnData + thousand[2] + Numberword;
                                break;
                            case 9:
                                returnData = returnData + thousand[3] + Numberword;
                                break;
                            case 12:
                                returnData = returnData + thousand[4] + Numberword;
                                break;
                        }
                        break;
                    case 1:
                    case 4:
                    case 7:
                    case 10:
                    case 13:
                        if (Convert.ToInt32(digits[i]) == 0)
                        {
                            if (Convert.ToInt32(digits[i - 1]) == 0)
                                returnData += Numberword;
                            else
                                returnData = returnData + ones[Convert.ToInt32(digits[i - 1]) - 1] + Numberword;
                            conTrue = true;
                        }
                        else if (Convert.ToInt32(digits[i]) == 1)
                        {
                            returnData = returnData + Teen[Convert.ToInt32(digits[i - 1])] + Numberword;
                            conTrue = true;
                        }
                        else
                        {
                            // For tens digits from 2 to 9, the tens word is added, with a hyphen
                            // when a units digit follows. For 42 this gives "forty-" and then "two
                            // ".
                            if (!(Convert.ToInt32(digits[i]) == 0 | Convert.ToInt32(digits[i]) == 1))
                                returnData += tens[Convert.ToInt32(digits[i]) - 2];
                            if (Convert.ToInt32(digits[i - 1]) != 0)
                            {
                                returnData += sep;
                            }
                            conTrue = false;
                        }
                        break;
                    default:
                        if (Convert.ToInt32(digits[i]) == 0)
                            returnData += Numberword;
                        else
                            returnData = returnData + ones[Convert.ToInt32(digits[i]) - 1] + Numberword;
                        if (Convert.ToInt32(digits[i]) != 0)
                            returnData = returnData + thousand[0] + Numberword;
                        break;
                }
            }

            return returnData;
        }

        /// <summary>
        /// Uses integer division, so 125 gives "02:05". Hours do not wrap at 24: 1500 gives
        /// "25:00".
        /// </summary>
        public static string MinToHM(int m)
        {
            return string.Format("{0:00}:{1:00}", m / 60, m % 60);

        }

        #region " Distance functions"

        /// <summary>
        /// Below 1000 the whole metres are shown, as in "850 m". Otherwise kilometres are shown
        /// with up to three decimals, so 1500 gives "1.5 km" and 2000 gives "2 km". Negative values
        /// such as CalcDistance's -1 take the metre branch.
        /// </summary>
        public static string DistanceFormat(int m)
        {
            if (m < 1000)
                return string.Format("{0} m", m);
            else
                return string.Format("{0:#.###} km", m / 1000.0);
        }
        /// <summary>
        /// The metre branch rounds with SafeInt, so 999.6 shows as "1000 m".
        /// </summary>
        public static string DistanceFormat(double m)
        {
            if (m < 1000)
                return string.Format("{0} m", SafeInt(m));
            else
                return string.Format("{0:#.###} km", m / 1000.0);
        }

        /// <summary>
        /// <para>Validates a coordinate based on it's Latitude and Longitude</para>
        /// </summary>
        /// <param name="Latitude">The Latitude of the Coordinate</param>
        /// <param name="Longitude">The Longitude of the Coordinate</param>
        /// <returns>TRUE if coordinate is in bounds</returns>
        public static bool IsValidLocation(double Latitude, double Longitude)
        {
            return CoordinateValidator.Validate(Latitude, Longitude);
        }

        /// <summary>
        /// Check if LocationStr holds a valid location in the format "lat{Sep}long"
        /// </summary>
        public static bool IsValidLocation(string LocationStr, string Sep = "-")
        {
            // Missing or non-numeric parts become 0 through SafeN and are validated as that 0
            // coordinate.
            return CoordinateValidator.Validate(SafeN(LocationPart(LocationStr, 1, Sep)), SafeN(LocationPart(LocationStr, 2, Sep)));
        }

        /// <summary>
        /// Part p (1 or 2) of a "lat{Sep}long" text. Either part may begin with a minus sign, so the
        /// separator is looked for after the first character.
        /// </summary>
        internal static string LocationPart(string s, int p, string Sep)
        {
            // For "-33.9-18.4" with Sep "-", the search from index 1 finds the '-' at index 5,
            // giving "-33.9" and "18.4". For "10.5--20.1" the second part is "-20.1". With no
            // separator, the whole text is part 1 and part 2 is "". Null is treated as empty text.
            s = s ?? "";
            int i = s.Length > 0 ? s.IndexOf(Sep, 1, StringComparison.Ordinal) : -1;
            if (i < 0) return p == 1 ? s : "";
            return p == 1 ? s.Substring(0, i) : s.Substring(i + Sep.Length);
        }

        /// <summary>
        /// <para>Validates a coordinate based on it's Latitude and Longitude</para>
        /// </summary>
        /// <param name="Latitude">The Latitude of the Coordinate</param>
        /// <param name="Longitude">The Longitude of the Coordinate</param>
        /// <returns>TRUE if coordinate is in bounds</returns>
        public static bool ValidateLocation(double Latitude, double Longitude)
        {
            // Same check as IsValidLocation. LocationInfo.IsAvailable calls this name.
            return CoordinateValidator.Validate(Latitude, Longitude);
        }

        /// <summary>
        /// Calculate Distance Between 2 GPS Points
        /// </summary>
        /// <param name="StartPoint">Starting Point: Format "lat-Long" Lat & Long are double</param>
        /// <param name="EndPoint">Ending point: Format "lat-Long" Lat & Long are double</param>
        /// <param name="Sep">Separator between Lat & Long</param>
        /// <returns>Distance in meters, or -1 for invalid points</returns>

        public static double CalcDistance(string StartPoint, string EndPoint, string Sep = "-")
        {
            if (StartPoint == null || EndPoint == null)
                return -1;

            string SL = LocationPart(StartPoint, 1, Sep);
            string SlL = LocationPart(StartPoint, 2, Sep);

            if (!(IsNumeric(SL) && IsNumeric(SlL)))
                return -1;

            string EL = LocationPart(EndPoint, 1, Sep);
            string ElL = LocationPart(EndPoint, 2, Sep);

            if (!(IsNumeric(EL) && IsNumeric(ElL)))
                return -1;
            
            double _SL = Convert.ToDouble(SL);
            double _SlL = Convert.ToDouble(SlL);
            double _EL = Convert.ToDouble(EL);
            double _ElL = Convert.ToDouble(ElL);


            if (!(CoordinateValidator.Validate(_SL, _SlL) && CoordinateValidator.Validate(_EL, _ElL) ))
                return -1;

            Coordinate c1 = new Coordinate { Latitude = Convert.ToDouble(LocationPart(StartPoint, 1, Sep)), Longitude = Convert.ToDouble(LocationPart(StartPoint, 2, Sep)) };
            Coordinate c2 = new Coordinate { Latitude = Convert.ToDouble(LocationPart(EndPoint, 1, Sep)), Longitude = Convert.ToDouble(LocationPart(EndPoint, 2, Sep)) };
            // Passes 2 as the library's precision argument and asks for the distance in metres.
            return GeoCalculator.GetDistance(c1, c2, 2, DistanceUnit.Meters);
        }

        /// <summary>
        /// Returns -1 unless both points are available, meaning not (0,0) and validated. A null
        /// argument throws.
        /// </summary>
        public static double CalcDistance(LocationInfo StartPoint, LocationInfo EndPoint)
        {
            if (StartPoint.IsAvailable && EndPoint.IsAvailable)
            {
                Coordinate c1 = new Coordinate { Latitude = StartPoint.Latitude, Longitude = StartPoint.Longitude };
                Coordinate c2 = new Coordinate { Latitude = EndPoint.Latitude, Longitude = EndPoint.Longitude };
                return GeoCalculator.GetDistance(c1, c2, 2, DistanceUnit.Meters);
            }
            else
                return -1;
        }

        #endregion

        #region " QTY functions "

        /// <summary>
        /// Qty is in main units, and its fraction holds the smaller units. Pack1 is sub units per
        /// main unit, and Pack2 is small units per sub unit. ReqQty 1, 2 or 3 selects main, sub or
        /// small, any other value gives 0, and the input sign is restored. For example, Qty 2.35
        /// with Pack1 10 and Pack2 6 gives main 2, sub 3 and small 3.
        /// </summary>
        public static double GetQty(double Qty, double Pack1, double Pack2, int ReqQty)
        {
            double MainQty;
            double SubQty;
            double SmallQty;
            int sign = 1;

            if (Qty < 0)
            {
                Qty = Math.Abs(Qty);
                sign = -1;
            }

            if (Pack1 == 0)
                Pack1 = 1;

            MainQty = Pack1 == 1 ? Qty : Math.Truncate(Qty);
            // Adding 1e-10 before truncating absorbs floating error: 0.35*10 evaluates just under
            // 3.5, and 0.3*10 evaluates to 2.9999999999999996, which would otherwise truncate to
            // 2. When Pack2 is 1 the sub quantity keeps its fraction, so the small quantity comes
            // out 0.
            SubQty = Pack2 == 1 ? (Qty - MainQty) * Pack1 : Math.Truncate((Qty - MainQty) * Pack1 + 0.0000000001);
            SmallQty = (Qty - MainQty - SubQty / Pack1) * Pack2 * Pack1;


            switch (ReqQty)
            {
                case 1:
                    return sign * Math.Round(MainQty, 2);

                case 2:
                    return sign * Math.Round(SubQty, 2);

                case 3:
                    return sign * Math.Round(SmallQty, 2);
            }

            return 0;
        }

        /// <summary>
        /// Splits the quantity the same way as GetQty and drops the sign. 2.35 with packs 10 and 6
        /// gives "2 box  ( 3 pack)  [ 3 piece] ". The sub part appears when either the sub or small
        /// quantity is positive, and the small part appears only when it is positive.
        /// </summary>
        public static string GetQtyText(double Qty, double MainUnitPack, double SubUnitPack, string MainUnit, string SubUnit, string SmallUnit)
        {
            if (Qty < 0)
            {
                Qty = Math.Abs(Qty);
            }

            if (MainUnitPack == 0)
                MainUnitPack = 1;

            double MainQty = MainUnitPack == 1 ? Qty : Math.Truncate(Qty);
            double SubQty = SubUnitPack == 1 ? (Qty - MainQty) * MainUnitPack : Math.Truncate((Qty - MainQty) * MainUnitPack + 0.0000000001);
            double SmallQty = Math.Round((Qty - MainQty - SubQty / MainUnitPack) * SubUnitPack * MainUnitPack, 2);

            string ret = String.Format("{0} {1} ", Math.Round(MainQty, 2), MainUnit);

            if (SubQty > 0 || SmallQty > 0)
            {
                ret += String.Format(" ( {0} {1}) ", Math.Round(SubQty, 2), SubUnit);
                if (SmallQty > 0)
                {
                    ret += String.Format(" [ {0} {1}] ", Math.Round(SmallQty, 2), SmallUnit);
                }
            }

            return ret;
        }

        public static double SetQty(double MainQty, double SubQty, double SmallQty, double MainPack, double SubPack)
        {
            MainPack = MainPack == 0 ? 1 : MainPack;
            SubPack = SubPack == 0 ? 1 : SubPack;
            // Inverse of GetQty: 2 + 3/10 + 3/(10*6) gives 2.35. Zero packs are treated as 1 so
            // that the division stays finite.
            return MainQty + SubQty / MainPack + SmallQty / MainPack / SubPack;
        }

        #endregion
    }



    /// <summary>
    /// A latitude/longitude pair that can be read from "lat-long" text, written back to text, and
    /// passed to CalcDistance.
    /// </summary>
    public class LocationInfo
    {
        /// <summary>
        /// (0,0) counts as unavailable, as does any pair that fails ValidateLocation.
        /// </summary>
        public bool IsAvailable
        { get { return (Latitude != 0 | Longitude != 0) & (GenLib.ValidateLocation(Latitude, Longitude)); } }

        public double Latitude { get; set; }
        public double Longitude { get; set; }

        /// <summary>
        /// Marks this constructor for Json.NET to use when creating instances during
        /// deserialization.
        /// </summary>
        [Newtonsoft.Json.JsonConstructor]
        public LocationInfo(double _Latitude, double _Longitude)
        {
            Latitude = _Latitude;
            Longitude = _Longitude;
        }

        public LocationInfo(string _Location, string _Sep = "-")
        {
            // Unparseable parts become 0, so text with neither part parseable gives (0,0) and
            // IsAvailable is false.
            Latitude = GenLib.SafeN(GenLib.LocationPart(_Location, 1, _Sep));
            Longitude = GenLib.SafeN(GenLib.LocationPart(_Location, 2, _Sep));
        }

        public override string ToString()
        {
            // Always joins with "-" in the current culture's number format, so the default string
            // constructor can read it back. A negative longitude gives "lat--long", which
            // LocationPart splits correctly. Unavailable locations give "".
            if (this.IsAvailable)
                return string.Format("{0}-{1}", this.Latitude, this.Longitude);
            else
                return "";
        }
    }
}
