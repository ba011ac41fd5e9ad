/*
 * Draws EAN-8, EAN-13 and ISBN barcodes as a Windows Forms control; the ISBN layouts can add a
 * five-digit addon and price text. OnPaint calls createCode with the screen DPI. createCode picks
 * a Create method from the length and content of dataToEncode. Each Create method computes the
 * check digit, turns the digits into a string of '1' bar and '0' space modules through a
 * _bitpattern method, and draws each run of '1' as one rectangle in millimetre units onto a bitmap
 * sized for that DPI. The _eval flag is shared state that only unlock clears: while it is set,
 * createCode stamps a DEMO watermark and the public bitpattern methods return empty arrays. Every
 * property setter invalidates the control, so the next paint shows the change.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using System.Drawing;
using System.Drawing.Imaging;

namespace VelreRix.Forms_Control_EAN
{
    /// <summary>
    /// User control whose only visible content is the generated barcode bitmap. The drawing code
    /// works in millimetres throughout and converts to pixels only when it sizes the bitmap.
    /// </summary>
    public class CodeEAN : UserControl
    {
        // Pattern length constants
        private const int PATLEN_EAN8 = 3           // left guard
                                        + 4 * 7     // left data
                                        + 5         // center guard
                                        + 4 * 7     // right data
                                        + 3;        // right guard

        /// <summary>
        /// 95 modules for EAN-13. Indices 0-2, 45-49 and 92-94 are the guards, which the drawing
        /// code lengthens below the other bars.
        /// </summary>
        private const int PATLEN_EAN13 = 3          // left guard
                                        + 6 * 7     // left data
                                        + 5         // center guard
                                        + 6 * 7     // right data
                                        + 3;        // right guard

        /// <summary>
        /// 20 modules for the two-digit addon: a 4-module start pattern, two 7-module digits and
        /// one 2-module separator between them.
        /// </summary>
        private const int PATLEN_ADDON2 = 4         // left guard
                                        + 2 * 7     // data characters
                                        + 2;        // separator

        /// <summary>
        /// 47 modules for the five-digit addon: a 4-module start pattern, five 7-module digits and
        /// four 2-module separators.
        /// </summary>
        private const int PATLEN_ADDON5 = 4         // left guard
                                        + 5 * 7     // data characters
                                        + 4 * 2;    // separators

        /// <summary>
        /// Set by the constructor and cleared only by a successful unlock. While it is true,
        /// createCode watermarks every bitmap it returns and the public bitpattern methods return
        /// empty arrays. resetToDefaults does not touch it.
        /// </summary>
        private bool _eval;

        /// <summary>
        /// Module width and bar height in mm. The Create methods read these two only when _safeMode
        /// is false; otherwise they use 0.33 mm and 26 mm.
        /// </summary>
        private float _moduleWidth;
        private float _moduleHeight;
        /// <summary>
        /// Margins in mm, added on both sides of the symbol whatever the value of _safeMode.
        /// </summary>
        private float _marginX;
        private float _marginY;
        /// <summary>
        /// When true, the Create methods ignore _moduleWidth and _moduleHeight and use the fixed
        /// nominal size.
        /// </summary>
        private bool _safeMode;

        /// <summary>
        /// Digits to encode. In createCode their count, any hyphens and a 978/979 prefix decide
        /// which symbology is drawn.
        /// </summary>
        private string _dataToEncode;
        /// <summary>
        /// Used only on the ISBN paths. It is drawn as an addon only when it is exactly five
        /// characters long; any other length is ignored.
        /// </summary>
        private string _addon;
        /// <summary>
        /// Printed above the addon, cut to 10 characters, and only when an addon is drawn.
        /// </summary>
        private string _priceText;

        /// <summary>
        /// Bar widths of character set A
        /// </summary>
        private int[,] charsetA = new int[10, 4] { 
                                    {3,2,1,1},
                                    {2,2,2,1},
                                    {2,1,2,2},
                                    {1,4,1,1},
                                    {1,1,3,2},
                                    {1,2,3,1},
                                    {1,1,1,4},
                                    {1,3,1,2},
                                    {1,2,1,3},
                                    {3,1,1,2}
                                 };

        /// <summary>
        /// Bar widths of character set B
        /// </summary>
        private int[,] charsetB = new int[10, 4] { 
                                    {1,1,2,3},
                                    {1,2,2,2},
                                    {2,2,1,2},
                                    {1,1,4,1},
                                    {2,3,1,1},
                                    {1,3,2,1},
                                    {4,1,1,1},
                                    {2,1,3,1},
                                    {3,1,2,1},
                                    {2,1,1,3}
                                 };

        /// <summary>
        /// Characterset patterns for first digit of EAN13 / UPC-A
        /// </summary>
        private int[,] firstDigitParity = new int[10, 6] { 
                                    {0,0,0,0,0,0},
                                    {0,0,1,0,1,1},
                                    {0,0,1,1,0,1},
                                    {0,0,1,1,1,0},
                                    {0,1,0,0,1,1},
                                    {0,1,1,0,0,1},
                                    {0,1,1,1,0,0},
                                    {0,1,0,1,0,1},
                                    {0,1,0,1,1,0},
                                    {0,1,1,0,1,0}
                                 };


        /// <summary>
        /// Charactersets for addon-5
        /// </summary>
        private int[,] addon5Parity = new int[10, 5] { 
                                    {1,1,0,0,0},
                                    {1,0,1,0,0},
                                    {1,0,0,1,0},
                                    {1,0,0,0,1},
                                    {0,1,1,0,0},
                                    {0,0,1,1,0},
                                    {0,0,0,1,1},
                                    {0,1,0,1,0},
                                    {0,1,0,0,1},
                                    {0,0,1,0,1}
                                 };

        /// <summary>
        /// Designer container. It stays null unless the designer adds components, in which case
        /// Dispose releases it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        public CodeEAN()
        {
            // Designer setup runs first, then the barcode settings are filled in, so the first
            // paint already has valid data.
            InitializeComponent();
            resetToDefaults();
            // Set after resetToDefaults, so a new control always starts in demo mode.
            _eval = true;
        }

        /// <summary>
        /// Restores every drawing setting and the sample data, then repaints. It leaves _eval
        /// alone, so an unlocked control stays unlocked.
        /// </summary>
        public void resetToDefaults()
        {
            _moduleWidth = 0.33f;
            _moduleHeight = 26.0f;
            _marginX = 5.0f;
            _marginY = 5.0f;
            _safeMode = true;
            // Twelve digits, so createCode routes this value to CreateEAN13, which appends the
            // check digit 1.
            _dataToEncode = "401234567890";
            _addon = "";
            _priceText = "";
            this.Invalidate();
        }

        /// <summary>
        /// Public access to the EAN-13 module string. data must be 13 digits including the check
        /// digit, because nothing on this path computes or checks it. While _eval is set the result
        /// is an empty array; once unlocked, a wrong length yields null.
        /// </summary>
        public Char[] bitpattern_ean13(string data)
        {
            if (_eval == true)
                return new Char[0];
            else
                return _bitpattern_ean13(data);
        }

        /// <summary>
        /// Same gate for EAN-8: data must already be 8 digits including the check digit. The result
        /// is an empty array in demo mode.
        /// </summary>
        public Char[] bitpattern_ean8(string data)
        {
            if (_eval == true)
                return new Char[0];
            else
                return _bitpattern_ean8(data);
        }

        /// <summary>
        /// Same gate for the five-digit addon. Once unlocked, the result is null for a length other
        /// than five or for any non-digit.
        /// </summary>
        public Char[] bitpattern_addon5(string data)
        {
            if (_eval == true)
                return new Char[0];
            else
                return _bitpattern_addon5(data);
        }

        /// <summary>
        /// Compares key with a string composed from the character codes of four positions in user.
        /// Only an exact, case-sensitive match switches the control out of demo mode.
        /// </summary>
        public bool unlock(string user, string key)
        {
            // Reads indexes 1, 2, 7 and 8, so user must have at least nine characters; a shorter
            // string throws IndexOutOfRangeException.
            char c = user[1];
            char d = user[2];
            int r1 = c * d;
            c = user[7];
            d = user[8];
            int r2 = c * d;
            r2 += 1045;
            string s = string.Format("WSFC2-0100-{0}{1}", r1, r2);
            // A match clears _eval but does not call Invalidate, so a watermark already on screen
            // stays until the next repaint. A mismatch leaves _eval unchanged.
            if (s == key)
            {
                _eval = false;
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Bindable, so the value can follow a data source. DefaultValue tells the designer when
        /// the value need not be serialized. Setting it repaints at once.
        /// </summary>
        [
            System.ComponentModel.Bindable(true),
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.Description("Data to encode"),
            System.ComponentModel.DefaultValue("401234567890")
        ]
        public string dataToEncode
        {
            get
            {
                return _dataToEncode;
            }
            set
            {
                _dataToEncode = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// createCode passes this to the ISBN Create methods. They draw it only when its length is
        /// exactly 5. A five-character value containing a non-digit makes them return null, so
        /// nothing at all is drawn.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.Bindable(true),
            System.ComponentModel.DefaultValue(""),
            System.ComponentModel.Description("Addon barcode (five digits, ISBN only)")
        ]
        public string addon
        {
            get
            {
                return _addon;
            }
            set
            {
                _addon = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Drawn only next to an addon, and truncated to 10 characters there.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.Bindable(true),
            System.ComponentModel.DefaultValue(""),
            System.ComponentModel.Description("Price text (10 characters, ISBN only)")
        ]
        public string priceText
        {
            get
            {
                return _priceText;
            }
            set
            {
                _priceText = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Takes effect only when safeMode is false. The digit font, the caption font and the ISBN
        /// quiet zone all scale with it relative to 0.33 mm.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.DefaultValue(0.33f),
            System.ComponentModel.Description("Width of the smallest bar in mm")
        ]
        public float moduleWidth
        {
            get
            {
                return _moduleWidth;
            }
            set
            {
                _moduleWidth = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Bar height in mm, likewise used only when safeMode is false. Guard bars are drawn half a
        /// text height longer than this.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.DefaultValue(26),
            System.ComponentModel.Description("Height of the barcode in mm")
        ]
        public float moduleHeight
        {
            get
            {
                return _moduleHeight;
            }
            set
            {
                _moduleHeight = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Added on the left and on the right, so the bitmap grows by twice this value.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.DefaultValue(5),
            System.ComponentModel.Description("Left/right margin of the barcode in mm")
        ]
        public float marginX
        {
            get
            {
                return _marginX;
            }
            set
            {
                _marginX = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Added above and below. The ISBN layouts also reserve a caption row inside this space.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.DefaultValue(5),
            System.ComponentModel.Description("Top/bottom margin of the barcode in mm")
        ]
        public float marginY
        {
            get
            {
                return _marginY;
            }
            set
            {
                _marginY = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// True pins the symbol to 0.33 mm modules and 26 mm bars; false uses moduleWidth and
        /// moduleHeight.
        /// </summary>
        [
            System.ComponentModel.Category("Barcode"),
            System.ComponentModel.DefaultValue(true),
            System.ComponentModel.Description("False for user-specific width and height, true for safe mode")
        ]
        public bool safeMode
        {
            get
            {
                return _safeMode;
            }
            set
            {
                _safeMode = value;
                this.Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // Cleared to white first, so the area outside the bitmap is blank, and so is the whole
            // control when drawing fails.
            e.Graphics.FillRectangle(Brushes.White, 0, 0, Width, Height);

            try
            {
                // The DpiX of the paint surface is the resolution; at 96 DPI a default EAN-13
                // becomes a 167 by 149 pixel bitmap. When createCode returns null, DrawImage
                // throws ArgumentNullException. The empty catch swallows it, so invalid data shows
                // only white.
                Bitmap bmp = createCode(e.Graphics.DpiX);
                e.Graphics.DrawImage(bmp, new Point(0, 0));
                // Disposed right after drawing, because each paint creates a fresh bitmap.
                bmp.Dispose();
            }
            catch
            {
            }
        }


        /// <summary>
        /// Creates a bitmap from the given data parameter.
        /// </summary>
        /// <param name="resolution">Resolution of the graphics object target device.</param>
        /// <returns>A bitmap drawing of a the barcode. Might be null if the parameter
        /// is too short or too long or does not hold a correct checksum.</returns>
        public Bitmap createCode(float resolution)
        {
            // Stays null unless one of the length rules below matches and the chosen Create method
            // succeeds.
            Bitmap bmp = null;

            // Lengths 7 and 8 are tested before hyphens. A 7- or 8-character string with hyphens
            // therefore still goes to EAN-8 and fails its digit check there.
            if (_dataToEncode.Length == 7 || _dataToEncode.Length == 8)
            {
                bmp = CreateEAN8(_dataToEncode, resolution);
            }
            else
            {
                // A hyphen marks ISBN input. The hyphenated string itself is passed on, because
                // the Create methods strip hyphens themselves and print the original in the
                // caption.
                if (_dataToEncode.IndexOf('-') >= 0)    // ISBN with -
                {
                    string trimmed = _dataToEncode.Replace("-", "");
                    // A stripped length other than 10 or 13 leaves bmp null.
                    if (trimmed.Length == 10)
                    {
                        bmp = CreateISBN10(_dataToEncode, _addon, _priceText, resolution);
                    }
                    if (trimmed.Length == 13)
                    {
                        bmp = CreateISBN13(_dataToEncode, _addon, _priceText, resolution);
                    }
                }
                else                                    // EAN
                {
                    // Twelve digits: the check digit is computed and appended.
                    if (_dataToEncode.Length == 12)
                    {
                        bmp = CreateEAN13(_dataToEncode, resolution);
                    }

                    // Thirteen digits: the last digit is replaced by the computed check digit, not
                    // verified against it. A 978 or 979 prefix selects the ISBN layout with
                    // caption and addon, as for 9783161484100.
                    if (_dataToEncode.Length == 13)
                    {
                        if (_dataToEncode.Substring(0, 3) == "978" || _dataToEncode.Substring(0, 3) == "979")
                            bmp = CreateISBN13(_dataToEncode, _addon, _priceText, resolution);
                        else
                            bmp = CreateEAN13(_dataToEncode, resolution);
                    }
                }
            }
            // Only bitmaps that were built get the watermark. Any other input, such as 9 or 11
            // digits, returns null.
            if (bmp != null)
            {
                MakeEval(bmp);
                return bmp;
            }
            else
                return null;
        }


        /// <summary>
        /// Creates a bitmap of a ISBN-10 barcode according to the given parameters
        /// </summary>
        /// <param name="data">String to encode</param>
        /// <param name="addon">Addon number (5 digits) encoded beside the barcode. Can be an empty string.</param>
        /// <param name="price">Price string (10 characters). Can be an empty string.</param>
        /// <param name="resolution">Resolution of the graphics object target device.</param>
        /// <returns>Corresponding bitmap or null</returns>
        private Bitmap CreateISBN10(string data, string addon, string price, float resolution)
        {
            // Hyphens are removed only for the length test and the encoding; data keeps them for
            // the caption.
            string trimmed = data.Replace("-", "");
            if (trimmed.Length != 10)
                return null;

            // convert to EAN-13 format
            trimmed = "978" + trimmed.Substring(0, 9);
            // The nine ISBN-10 data digits behind 978 form the twelve EAN-13 data digits, and the
            // old check character is dropped. Example: 3-16-148410-0 becomes 978316148410, whose
            // check digit is 0, giving 9783161484100. A tenth character of X is harmless because
            // it is dropped. A non-digit among the first nine makes checksum_ean13 return -1.
            int checksum = checksum_ean13(trimmed);
            if (checksum == -1)
                return null;
            // Fourteen slots are allocated, but only the first 13 make up the pattern string.
            char[] cPattern = new char[14];
            trimmed.CopyTo(0, cPattern, 0, 12);
            cPattern[12] = (char)('0' + checksum);
            string pattern = new string(cPattern, 0, 13);
            char[] bitpattern = _bitpattern_ean13(pattern);
            if (bitpattern == null)
                return null;

            // addon
            char[] addonPattern = null;
            // An addon of any length other than five is skipped. A five-character addon that is
            // not all digits aborts the whole symbol.
            if (addon.Length == 5)
            {
                addonPattern = _bitpattern_addon5(addon);
                if (addonPattern == null)
                    return null;
            }

            // Safe mode fixes the nominal 0.33 mm by 26 mm; otherwise the user values apply.
            float module_w = 0.33f;
            float module_h = 26.0f;
            if (_safeMode == false)
            {
                module_w = _moduleWidth;
                module_h = _moduleHeight;
            }

            // All text metrics scale with the module width relative to 0.33 mm. At 0.33 mm this
            // gives a 10 pt font, a 3 mm quiet zone for the leading digit, and a text height of
            // about 3.53 mm.
            float symbol_font_size = 10.0f * (module_w / 0.33f);            // pt
            float text_distance = 3.0f * (module_w / 0.33f);                // mm
            // Worked example at module_w 0.66: the font is 20 pt, text_distance is 6 mm and
            // text_height is about 7.06 mm.
            float text_height = 0.35277778f * symbol_font_size;             // mm (1pt = 0.35277778mm)

            // symbol size in mm
            float width = PATLEN_EAN13 * module_w + text_distance + 2.0f * _marginX;
            // The addon adds its 47 modules plus one more text_distance of gap between the main
            // symbol and the addon.
            if (addonPattern != null)
            {
                width += PATLEN_ADDON5 * module_w + text_distance;
            }
            // Two text heights: one above the bars for the ISBN caption, one below for the digits.
            float height = module_h + 2.0f * _marginY + 2.0f * text_height;

            // symbol size in pixels
            width = width * resolution / 25.4f;
            // With default settings and an addon at 96 DPI, width = 31.35 + 3 + 10 + 15.51 + 3 =
            // 62.86 mm, about 237 px, and height = 26 + 10 + 7.06 = 43.06 mm, about 162 px. The
            // int casts below truncate these.
            height = height * resolution / 25.4f;

            // create bitmap
            Bitmap symbol = new Bitmap((int)width,
                                       (int)height,
                                       PixelFormat.Format32bppPArgb);
            // Giving the bitmap the same DPI lets the millimetre page unit map onto the pixel grid
            // used for sizing.
            symbol.SetResolution(resolution, resolution);

            // create drawing context
            Graphics drawingContext = Graphics.FromImage(symbol);
            // Every coordinate and size from here on is in millimetres.
            drawingContext.PageUnit = GraphicsUnit.Millimeter;

            // set up defaults
            drawingContext.FillRectangle(Brushes.White,
                  new Rectangle(0, 0, (int)width, (int)height));

            // resolution based on PPI of the target device
            if (resolution < 300)
            {
                // Below 300 DPI a 0.33 mm module is only a pixel or a few wide, so anti-aliasing
                // softens the fractional bar edges. At higher resolutions bars keep hard edges.
                drawingContext.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                drawingContext.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }

            // prepare for drawing
            SolidBrush finalBrush = new SolidBrush(Color.Black);

            // Length of the current run of bar modules, reused by the addon loop below.
            int counter = 0;

            // optimized barcode when doing bar counting
            for (int i = 0; i < PATLEN_EAN13; i++)
            {
                // lookahead
                counter = lookahead_bars(bitpattern, i);
                // lookahead_bars returns the length of the run of '1' starting at i, or zero on a
                // space. Each run becomes one rectangle. Example: a pattern starting 1011 gives a
                // 1-module bar at 0 and a 2-module bar at 2.
                if (counter > 0)
                {
                    // Runs that start in the start guard (0-2), the centre guard (45-48) or the
                    // end guard (92 on) are lengthened by half a text height, so they reach down
                    // between the printed digits.
                    if (i < 3
                        || (i > 44 && i < 49)
                        || (i > 91))
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + text_distance + i * module_w,
                                            _marginY + text_height,
                                            counter * module_w,
                                            module_h + text_height / 2.0f));
                    }
                    else
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + text_distance + i * module_w,
                                            _marginY + text_height,
                                            counter * module_w,
                                            module_h));
                    }

                    // Skips the rest of this run; the loop increment then lands on the space
                    // module after it.
                    i += (counter - 1);
                }
            }

            // draw text
            Font font = new Font("Arial",
                                 symbol_font_size);

            // Stays 0 without an addon. The price is drawn only when an addon exists, so it never
            // uses this default.
            float basex_addon = 0.0f;

            // draw addon
            if (addonPattern != null)
            {
                // The addon starts after the 95 main modules and two text_distance gaps. Its bars
                // start one text height lower than the main bars and end level with the lengthened
                // guard bars, which leaves room for the addon digits printed above them.
                counter = 0;

                // addon bars
                basex_addon = _marginX + PATLEN_EAN13 * module_w + 2.0f * text_distance;
                for (int i = 0; i < PATLEN_ADDON5; i++)
                {
                    // lookahead
                    counter = lookahead_bars(addonPattern, i);
                    if (counter > 0)
                    {
                        drawingContext.FillRectangle(
                            finalBrush,
                            new RectangleF(basex_addon + i * module_w,
                                            _marginY + 2.0f * text_height,
                                            counter * module_w,
                                            module_h - text_height / 2.0f));

                        i += (counter - 1);
                    }
                }

                // addon number
                int j = 0;
                // Addon digits are labelled where i is 3 + 9k. Each digit takes 7 modules plus a
                // 2-module separator, so digit k's bars begin at 4 + 9k and its label starts one
                // module earlier. j walks the five addon characters in step with this.
                for (int i = 0; i < PATLEN_ADDON5; i++)
                {
                    if (i == 3
                        || i == 3 + 9
                        || i == 3 + 9 * 2
                        || i == 3 + 9 * 3
                        || i == 3 + 9 * 4)
                    {
                        string str = new string(addon[j], 1);
                        // Labels sit in the row between the caption and the addon bars.
                        drawingContext.DrawString(str, font, finalBrush, new PointF(basex_addon + i * module_w, _marginY + text_height));
                        j++;
                    }
                }
            }

            // Digit labels start after the 3-module start guard, on the line where the normal bars
            // end.
            PointF pt = new PointF(_marginX + text_distance + 3.0f * module_w, _marginY + text_height + module_h);
            for (int i = 0; i < 13; i++)
            {
                string str = new string(pattern[i], 1);

                // The first digit has no bars of its own; it only chooses the left-hand parity. It
                // is therefore printed 1.5 text_distance to the left of the start guard. pt.X is
                // restored afterwards, so digit 1 lands under the first data character.
                if (i == 0)
                {
                    pt.X -= 1.5f * text_distance;
                    drawingContext.DrawString(str, font, finalBrush, pt);
                    pt.X += (1.5f * text_distance);
                }
                else
                {
                    drawingContext.DrawString(str, font, finalBrush, pt);
                    // Each following label advances one 7-module character. After the sixth
                    // encoded digit, 4 extra modules step over the centre guard.
                    pt.X += (7.0f * module_w);
                    if (i == 6)
                        pt.X += (4.0f * module_w);
                }
            }

            // The caption font is 7 pt at 0.33 mm and scales the same way as the digit font.
            Font captionFont = new Font("Arial",
                                        7.0f * (module_w / 0.33f));

            // caption and price
            drawingContext.DrawString("ISBN " + data,
                                      captionFont,
                                      finalBrush,
                                      new PointF(_marginX + text_distance, _marginY));
            // The price is printed only above the addon, truncated to 10 characters. Without an
            // addon it is dropped.
            if (price.Length > 0 && addonPattern != null)
            {
                drawingContext.DrawString(price.Substring(0, Math.Min(price.Length, 10)),
                                          captionFont,
                                          finalBrush,
                                          new PointF(basex_addon,
                                                    _marginY));
            }

            // The graphics, brush and fonts are released here; the caller owns the returned bitmap
            // and must dispose it.
            drawingContext.Dispose();
            finalBrush.Dispose();
            font.Dispose();
            captionFont.Dispose();
            return symbol;
        }

        /// <summary>
        /// Creates a bitmap of a ISBN-13 barcode according to the given parameters
        /// </summary>
        /// <param name="data">String to encode</param>
        /// <param name="addon">Addon number (5 digits) encoded beside the barcode. Can be an empty string.</param>
        /// <param name="price">Price string (10 characters). Can be an empty string.</param>
        /// <param name="resolution">Resolution of the graphics object target device.</param>
        /// <returns>Corresponding bitmap or null</returns>
        private Bitmap CreateISBN13(string data, string addon, string price, float resolution)
        {
            // Here the 978/979 prefix is already present. Only the first twelve digits are encoded
            // as data: the thirteenth must still be a digit, but it is replaced by the computed
            // check digit, so a wrong one is replaced, not rejected.
            string trimmed = data.Replace("-", "");
            if (trimmed.Length != 13)
                return null;

            int checksum = checksum_ean13(trimmed);
            if (checksum == -1)
                return null;
            char[] cPattern = new char[14];
            trimmed.CopyTo(0, cPattern, 0, 12);
            cPattern[12] = (char)('0' + checksum);
            string pattern = new string(cPattern, 0, 13);
            char[] bitpattern = _bitpattern_ean13(pattern);
            if (bitpattern == null)
                return null;

            // addon
            char[] addonPattern = null;
            // Same addon rule as CreateISBN10: only length five counts, and a non-digit aborts the
            // symbol.
            if (addon.Length == 5)
            {
                addonPattern = _bitpattern_addon5(addon);
                if (addonPattern == null)
                    return null;
            }


            // Layout from here on matches CreateISBN10, including the sizing, the guard
            // lengthening and the label positions.
            float module_w = 0.33f;
            float module_h = 26.0f;
            if (_safeMode == false)
            {
                module_w = _moduleWidth;
                module_h = _moduleHeight;
            }

            float symbol_font_size = 10.0f * (module_w / 0.33f);            // pt
            float text_distance = 3.0f * (module_w / 0.33f);                // mm
            float text_height = 0.35277778f * symbol_font_size;             // mm (1pt = 0.35277778mm)

            // symbol size in mm
            float width = PATLEN_EAN13 * module_w + text_distance + 2.0f * _marginX;
            if (addonPattern != null)
            {
                width += PATLEN_ADDON5 * module_w + text_distance;
            }
            // Caption row above the bars, digit row below them.
            float height = module_h + 2.0f * _marginY + 2.0f * text_height;

            // symbol size in pixels
            width = width * resolution / 25.4f;
            height = height * resolution / 25.4f;

            // create bitmap
            Bitmap symbol = new Bitmap((int)width,
                                       (int)height,
                                       PixelFormat.Format32bppPArgb);
            symbol.SetResolution(resolution, resolution);

            // create drawing context
            Graphics drawingContext = Graphics.FromImage(symbol);
            drawingContext.PageUnit = GraphicsUnit.Millimeter;

            // set up defaults
            drawingContext.FillRectangle(Brushes.White,
                  new Rectangle(0, 0, (int)width, (int)height));

            // resolution based on PPI of the target device
            if (resolution < 300)
            {
                drawingContext.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                drawingContext.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }

            // prepare for drawing
            SolidBrush finalBrush = new SolidBrush(Color.Black);

            int counter = 0;

            // optimized barcode when doing bar counting
            for (int i = 0; i < PATLEN_EAN13; i++)
            {
                // lookahead
                counter = lookahead_bars(bitpattern, i);
                if (counter > 0)
                {
                    // Guard runs get the extra half text height, as in CreateISBN10.
                    if (i < 3
                        || (i > 44 && i < 49)
                        || (i > 91))
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + text_distance + i * module_w,
                                            _marginY + text_height,
                                            counter * module_w,
                                            module_h + text_height / 2.0f));
                    }
                    else
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + text_distance + i * module_w,
                                            _marginY + text_height,
                                            counter * module_w,
                                            module_h));
                    }

                    i += (counter - 1);
                }
            }

            // draw text
            Font font = new Font("Arial",
                                 symbol_font_size);

            float basex_addon = 0.0f;

            // draw addon
            if (addonPattern != null)
            {
                counter = 0;

                // addon bars
                basex_addon = _marginX + PATLEN_EAN13 * module_w + 2.0f * text_distance;
                for (int i = 0; i < PATLEN_ADDON5; i++)
                {
                    // lookahead
                    counter = lookahead_bars(addonPattern, i);
                    if (counter > 0)
                    {
                        drawingContext.FillRectangle(
                            finalBrush,
                            new RectangleF(basex_addon + i * module_w,
                                            _marginY + 2.0f * text_height,
                                            counter * module_w,
                                            module_h - text_height / 2.0f));

                        // Skips the rest of the addon bar run.
                        i += (counter - 1);
                    }
                }

                // addon number
                int j = 0;
                for (int i = 0; i < PATLEN_ADDON5; i++)
                {
                    if (i == 3
                        || i == 3 + 9
                        || i == 3 + 9 * 2
                        || i == 3 + 9 * 3
                        || i == 3 + 9 * 4)
                    {
                        string str = new string(addon[j], 1);
                        drawingContext.DrawString(str, font, finalBrush, new PointF(basex_addon + i * module_w, _marginY + text_height));
                        j++;
                    }
                }
            }

            // Labels begin after the start guard, at the bottom edge of the normal bars.
            PointF pt = new PointF(_marginX + text_distance + 3.0f * module_w, _marginY + text_height + module_h);
            for (int i = 0; i < 13; i++)
            {
                string str = new string(pattern[i], 1);

                if (i == 0)
                {
                    pt.X -= 1.5f * text_distance;
                    drawingContext.DrawString(str, font, finalBrush, pt);
                    pt.X += (1.5f * text_distance);
                }
                else
                {
                    drawingContext.DrawString(str, font, finalBrush, pt);
                    pt.X += (7.0f * module_w);
                    if (i == 6)
                        pt.X += (4.0f * module_w);
                }
            }

            Font captionFont = new Font("Arial",
                                        7.0f * (module_w / 0.33f));

            // caption and price
            drawingContext.DrawString("ISBN " + data,
                                      captionFont,
                                      finalBrush,
                                      new PointF(_marginX + text_distance, 
                                                _marginY));
            // The price needs an addon and is cut to 10 characters.
            if (price.Length > 0  && addonPattern != null)
            {
                drawingContext.DrawString(price.Substring(0, Math.Min(price.Length, 10)),
                                          captionFont,
                                          finalBrush,
                                          new PointF(basex_addon,
                                                    _marginY));
            }

            // Drawing resources are released; the caller owns the bitmap.
            drawingContext.Dispose();
            finalBrush.Dispose();
            font.Dispose();
            captionFont.Dispose();
            return symbol;
        }

        /// <summary>
        /// Creates a bitmap of a EAN8 barcode according to the given parameters
        /// </summary>
        /// <param name="data">String to encode</param>
        /// <param name="resolution">Resolution of the graphics object target device.</param>
        /// <returns>Corresponding bitmap or null</returns>
        private Bitmap CreateEAN8(string data, float resolution)
        {
            // Accepts 7 or 8 digits; with 8, the last digit is overwritten by the computed check
            // digit. Example: 9638507 gets check digit 4 and is drawn as 96385074.
            int checksum = checksum_ean8(data);
            if (checksum == -1)
                return null;

            char[] cPattern = new char[9];
            // Copies only the seven data digits; slot 7 gets the check digit.
            data.CopyTo(0, cPattern, 0, 7);
            cPattern[7] = (char)('0' + checksum);
            string pattern = new string(cPattern, 0, 8);
            char[] bitpattern = _bitpattern_ean8(pattern);
            if (bitpattern == null)
                return null;

            float module_w = 0.33f;
            float module_h = 26.0f;
            if (_safeMode == false)
            {
                module_w = _moduleWidth;
                module_h = _moduleHeight;
            }

            // EAN-8 has no caption and no digit outside the bars, so no text_distance is computed.
            float symbol_font_size = 10.0f * (module_w / 0.33f);            // pt
            float text_height = 0.35277778f * symbol_font_size;             // mm (1pt = 0.35277778mm)

            // symbol size in mm
            float width = PATLEN_EAN8 * module_w + 2.0f * _marginX;
            // One text height, for the digit row under the bars.
            float height = module_h + 2.0f * _marginY + text_height;

            // symbol size in pixels
            width = width * resolution / 25.4f;
            // At default settings and 96 DPI: width 22.11 + 10 = 32.11 mm, about 121 px; height 26
            // + 10 + 3.53 = 39.53 mm, about 149 px.
            height = height * resolution / 25.4f;

            // create bitmap
            Bitmap symbol = new Bitmap((int)width,
                                       (int)height,
                                       PixelFormat.Format32bppPArgb);
            symbol.SetResolution(resolution, resolution);

            // create drawing context
            Graphics drawingContext = Graphics.FromImage(symbol);
            drawingContext.PageUnit = GraphicsUnit.Millimeter;

            // set up defaults
            drawingContext.FillRectangle(Brushes.White,
                  new Rectangle(0, 0, (int)width, (int)height));

            // resolution based on PPI of the target device
            if (resolution < 300)
            {
                drawingContext.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                drawingContext.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }

            // prepare for drawing
            SolidBrush finalBrush = new SolidBrush(Color.Black);

            int counter = 0;

            // optimized barcode when doing bar counting
            for (int i = 0; i < PATLEN_EAN8; i++)
            {
                // lookahead
                counter = lookahead_bars(bitpattern, i);
                if (counter > 0)
                {
                    // EAN-8 guards are the start at 0-2, the centre at 31-35 (runs begin at 32 and
                    // 34) and the end at 64-66. They are drawn half a text height longer.
                    if (i < 3
                        || (i > 31 && i < 36)
                        || (i > 63))
                    {
                        // Without a caption row the bars start directly at _marginY.
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + i * module_w,
                                           _marginY,
                                           counter * module_w,
                                           module_h + text_height / 2.0f));
                    }
                    else
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + i * module_w,
                                           _marginY,
                                           counter * module_w,
                                           module_h));
                    }

                    i += (counter - 1);
                }
            }

            // symbols
            Font font = new Font("Arial",
                                 symbol_font_size);
            // Labels start after the start guard. All eight digits are printed; after the fourth,
            // 4 extra modules cross the centre guard.
            PointF pt = new PointF(_marginX + 3.0f * module_w, _marginY + module_h);
            for (int i = 0; i < 8; i++)
            {
                string str = new string(pattern[i], 1);
                
                drawingContext.DrawString(str, font, finalBrush, pt);
                pt.X += (7.0f * module_w);
                if (i == 3) 
                    pt.X += (4.0f * module_w);
            }

            // Releases drawing resources; the bitmap goes to the caller.
            drawingContext.Dispose();
            finalBrush.Dispose();
            font.Dispose();
            return symbol;
        }


        /// <summary>
        /// Creates a bitmap of a EAN13 barcode according to the given parameters
        /// </summary>
        /// <param name="data">String to encode</param>
        /// <param name="resolution">Resolution of the graphics object target device.</param>
        /// <returns>Corresponding bitmap or null</returns>
        private Bitmap CreateEAN13(string data, float resolution)
        {
            // data must be 12 or 13 digits. Otherwise, or on any non-digit, checksum_ean13 returns
            // -1 and no bitmap is made.
            int checksum = checksum_ean13(data);
            if (checksum == -1)
                return null;
            char[] cPattern = new char[14];
            // Only the twelve data digits are copied; slot 12 receives the check digit.
            data.CopyTo(0, cPattern, 0, 12);
            cPattern[12] = (char)('0' + checksum);
            string pattern = new string(cPattern, 0, 13);
            char[] bitpattern = _bitpattern_ean13(pattern);
            if (bitpattern == null)
                return null;

            float module_w = 0.33f;
            float module_h = 26.0f;
            if (_safeMode == false)
            {
                module_w = _moduleWidth;
                module_h = _moduleHeight;
            }

            float symbol_font_size = 10.0f * (module_w / 0.33f);            // pt
            float text_distance = 3.0f * (module_w / 0.33f);                // mm
            float text_height = 0.35277778f * symbol_font_size;             // mm (1pt = 0.35277778mm)

            // symbol size in mm
            float width = PATLEN_EAN13 * module_w + text_distance + 2.0f * _marginX;
            // At default settings: width 31.35 + 3 + 10 = 44.35 mm and height 26 + 10 + 3.53 =
            // 39.53 mm, so at 96 DPI the bitmap is 167 by 149 pixels.
            float height = module_h + 2.0f * _marginY + text_height;

            // symbol size in pixels
            width = width * resolution / 25.4f;
            height = height * resolution / 25.4f;

            // create bitmap
            Bitmap symbol = new Bitmap((int)width,
                                       (int)height,
                                       PixelFormat.Format32bppPArgb);
            symbol.SetResolution(resolution, resolution);

            // create drawing context
            Graphics drawingContext = Graphics.FromImage(symbol);
            drawingContext.PageUnit = GraphicsUnit.Millimeter;

            // set up defaults
            drawingContext.FillRectangle(Brushes.White,
                  new Rectangle(0, 0, (int)width, (int)height));

            // resolution based on PPI of the target device
            if (resolution < 300)
            {
                drawingContext.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                drawingContext.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }

            // prepare for drawing
            SolidBrush finalBrush = new SolidBrush(Color.Black);

            int counter = 0;

            // optimized barcode when doing bar counting
            for (int i = 0; i < PATLEN_EAN13; i++)
            {
                // lookahead
                counter = lookahead_bars(bitpattern, i);
                if (counter > 0)
                {
                    // Same guard indices as the ISBN layouts, but with no caption row the bars
                    // start at _marginY.
                    if (i < 3
                        || (i > 44 && i < 49)
                        || (i > 91))
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + text_distance + i * module_w,
                                            _marginY,
                                            counter * module_w,
                                            module_h + text_height / 2.0f));
                    }
                    else
                    {
                        drawingContext.FillRectangle(finalBrush,
                            new RectangleF(_marginX + text_distance + i * module_w,
                                            _marginY,
                                            counter * module_w,
                                            module_h));
                    }

                    i += (counter - 1);
                }
            }

            // symbols
            Font font = new Font("Arial",
                                 symbol_font_size);
            // Labels start after the start guard, where the normal bars end. The first digit is
            // then shifted into the space left of the bars.
            PointF pt = new PointF(_marginX + text_distance + 3.0f * module_w, _marginY + module_h);
            for (int i = 0; i < 13; i++)
            {
                string str = new string(pattern[i], 1);

                if (i == 0)
                {
                    pt.X -= 1.5f * text_distance;
                    drawingContext.DrawString(str, font, finalBrush, pt);
                    pt.X += (1.5f * text_distance);
                }
                else
                {
                    drawingContext.DrawString(str, font, finalBrush, pt);
                    pt.X += (7.0f * module_w);
                    if (i == 6)
                        pt.X += (4.0f * module_w);
                }
            }

            drawingContext.Dispose();
            finalBrush.Dispose();
            font.Dispose();
            return symbol;
        }


        /// <summary>
        /// returns the number of 1's which are following the specified index
        /// </summary>
        protected int lookahead_bars(Char[] pattern, int index)
        {
            // Counts consecutive '1' from index onward. It returns 0 when pattern[index] is '0'
            // and stops at the array end, so a run ending on the last module is still counted in
            // full.
            int result = 0;
            for (int i = index; i < pattern.Length; i++)
            {
                if (pattern[i] == '1')
                    result++;
                else
                {
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// When _eval is set, draws a half-transparent bold DEMO label centred over the lower half
        /// of the passed bitmap, in place. Otherwise the bitmap is left unchanged.
        /// </summary>
        protected void MakeEval(Bitmap code)
        {
            if (_eval)
            {
                int w = code.Width;
                int h = code.Height;
                Font font = new Font("Arial", 24, FontStyle.Bold);
                Graphics g = Graphics.FromImage(code);
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
                StringFormat format = new StringFormat();
                format.Alignment = StringAlignment.Center;
                // The layout rectangle covers the bottom half of the bitmap, so the label overlaps
                // the lower bars and the digit row.
                g.DrawString("DEMO",
                             font,
                             new SolidBrush(Color.FromArgb(128, Color.Black)),
                             new RectangleF(0, h / 2, w, h / 2.0f),
                             format);
            }
        }


        /// <summary>
        /// Does all the job for generating the EAN13 character sets. String must be of length 13!
        /// </summary>
        private Char[] _bitpattern_ean13(string data)
        {
            // Expects all 13 digits including the check digit. Digits are not validated here, so
            // the Create methods pass only strings that checksum_ean13 has accepted.
            if (data.Length != 13)
                return null;

            char[] bit_pattern = new char[PATLEN_EAN13];
            // Four widths (space, bar, space, bar) for each of the 12 digits after the first,
            // taken from charsetA or charsetB.
            int[] pbuf = new int[12 * 4];

            // The first digit gets no bars of its own. It selects a row of firstDigitParity, which
            // decides which of the next six digits use charsetB instead of charsetA. Example:
            // 4012345678901 selects row 4.
            int firstdigit = data[0] - '0';

            int inext = 1;
            for (int current_digit = 0; current_digit < 12; current_digit++)
            {
                char vchar = (char)(data[inext] - '0');

                int parity;
                if (current_digit < 6)
                {
                    // Parity 1 selects charsetB for this left-hand digit.
                    parity = firstDigitParity[firstdigit, current_digit];
                }
                else
                {
                    // Right-hand digits always take charsetA widths; the colour swap below turns
                    // them into the right-hand character set.
                    parity = 0;
                }

                for (int index = 0; index < 4; index++)
                {
                    if (parity == 0)
                        pbuf[current_digit * 4 + index] = charsetA[vchar, index];
                    else
                        pbuf[current_digit * 4 + index] = charsetB[vchar, index];
                }

                inext++;
            }

            bit_pattern[0] = '1';
            bit_pattern[1] = '0';
            bit_pattern[2] = '1';

            int outindex = 3;
            // In the left half (entries 0-23), even entries are spaces and odd entries are bars;
            // the right half (24-47) swaps this, so each right digit starts with a bar. Every row
            // of both charsets sums to 7, which keeps outindex in step with PATLEN_EAN13.
            for (int i = 0; i < 48; i++)
            {
                for (int j = 0; j < pbuf[i]; j++)
                {
                    if (i < 24)
                    {
                        if ((i & 1) == 0x01)
                            bit_pattern[outindex] = '1';
                        else
                            bit_pattern[outindex] = '0';
                    }
                    else
                    {
                        if ((i & 1) == 0x01)
                            bit_pattern[outindex] = '0';
                        else
                            bit_pattern[outindex] = '1';
                    }

                    outindex++;
                }

                // After the sixth digit (entry 23), the 5-module 01010 centre guard is inserted.
                if (i == 23)
                {
                    bit_pattern[outindex] = '0';
                    bit_pattern[outindex + 1] = '1';
                    bit_pattern[outindex + 2] = '0';
                    bit_pattern[outindex + 3] = '1';
                    bit_pattern[outindex + 4] = '0';
                    outindex += 5;
                }
            }

            // outindex is now 3 + 42 + 5 + 42 = 92, so the end guard fills 92-94 and the array is
            // exactly full.
            bit_pattern[outindex] = '1';
            bit_pattern[outindex + 1] = '0';
            bit_pattern[outindex + 2] = '1';

            return bit_pattern;
        }

        /// <summary>
        /// Does all the job for generating the EAN8 character sets. String must be of length 8!
        /// </summary>
        private Char[] _bitpattern_ean8(string data)
        {
            // Expects all 8 digits including the check digit; digits are not validated here.
            if (data.Length != 8)
                return null;

            char[] bit_pattern = new char[PATLEN_EAN8];
            // 32 width entries for eight digits, all from charsetA. Only the colour swap in the
            // right half tells the two halves apart.
            int[] pbuf = new int[7 * 4 + 1 * 4];

            for (int current_digit = 0; current_digit < data.Length; current_digit++)
            {
                char vchar = (char)(data[current_digit] - '0');
                for (int index = 0; index < 4; index++)
                {
                    pbuf[current_digit * 4 + index] = charsetA[vchar, index];
                }
            }

            bit_pattern[0] = '1';
            bit_pattern[1] = '0';
            bit_pattern[2] = '1';

            int outindex = 3;
            // Entries 0-15 are the left four digits, starting with a space; entries 16-31 are the
            // right four, starting with a bar.
            for (int i = 0; i < 32; i++)
            {
                for (int j = 0; j < pbuf[i]; j++)
                {
                    if (i < 16)
                    {
                        if ((i & 1) == 0x01)
                            bit_pattern[outindex] = '1';
                        else
                            bit_pattern[outindex] = '0';
                    }
                    else
                    {
                        if ((i & 1) == 0x01)
                            bit_pattern[outindex] = '0';
                        else
                            bit_pattern[outindex] = '1';
                    }

                    outindex++;
                }

                // The centre guard follows the fourth digit (entry 15).
                if (i == 15)
                {
                    bit_pattern[outindex] = '0';
                    bit_pattern[outindex + 1] = '1';
                    bit_pattern[outindex + 2] = '0';
                    bit_pattern[outindex + 3] = '1';
                    bit_pattern[outindex + 4] = '0';
                    outindex += 5;
                }
            }

            // outindex is 3 + 28 + 5 + 28 = 64 here, so the end guard fills 64-66.
            bit_pattern[outindex] = '1';
            bit_pattern[outindex + 1] = '0';
            bit_pattern[outindex + 2] = '1';

            return bit_pattern;
        }

        /// <summary>
        /// Does all the job for generating the addon2 character sets. String must be of length 2!
        /// </summary>
        private Char[] _bitpattern_addon2(string data)
        {
            // Only the length is checked; the parse below relies on the characters being digits.
            if (data.Length != 2)
                return null;

            char[] bit_pattern = new char[PATLEN_ADDON2];
            int[] pbuf = new int[2 * 4];

            // int.Parse throws FormatException on text that is not a number. The value mod 4
            // chooses the sets for the two digits: 0 gives A A, 1 gives A B, 2 gives B A and 3
            // gives B B. Example: 34 gives 2, so the first digit uses charsetB and the second
            // charsetA.
            int parity_row = int.Parse(data) % 4;
            int d1 = data[0] - '0';
            int d2 = data[1] - '0';
            int[] addon2table = new int[8]; 

            switch (parity_row)
            {
                case 0:
                    addon2table[0] = charsetA[d1, 0];
                    addon2table[1] = charsetA[d1, 1];
                    addon2table[2] = charsetA[d1, 2];
                    addon2table[3] = charsetA[d1, 3];
                    addon2table[4] = charsetA[d2, 0];
                    addon2table[5] = charsetA[d2, 1];
                    addon2table[6] = charsetA[d2, 2];
                    addon2table[7] = charsetA[d2, 3];
                    break;
                case 1: 
                    addon2table[0] = charsetA[d1, 0];
                    addon2table[1] = charsetA[d1, 1];
                    addon2table[2] = charsetA[d1, 2];
                    addon2table[3] = charsetA[d1, 3];
                    addon2table[4] = charsetB[d2, 0];
                    addon2table[5] = charsetB[d2, 1];
                    addon2table[6] = charsetB[d2, 2];
                    addon2table[7] = charsetB[d2, 3];
                    break;
                case 2:
                    addon2table[0] = charsetB[d1, 0];
                    addon2table[1] = charsetB[d1, 1];
                    addon2table[2] = charsetB[d1, 2];
                    addon2table[3] = charsetB[d1, 3];
                    addon2table[4] = charsetA[d2, 0];
                    addon2table[5] = charsetA[d2, 1];
                    addon2table[6] = charsetA[d2, 2];
                    addon2table[7] = charsetA[d2, 3];
                    break;
                case 3:
                    addon2table[0] = charsetB[d1, 0];
                    addon2table[1] = charsetB[d1, 1];
                    addon2table[2] = charsetB[d1, 2];
                    addon2table[3] = charsetB[d1, 3];
                    addon2table[4] = charsetB[d2, 0];
                    addon2table[5] = charsetB[d2, 1];
                    addon2table[6] = charsetB[d2, 2];
                    addon2table[7] = charsetB[d2, 3];
                    break;
            }

            // The eight chosen widths become the whole width buffer.
            System.Array.Copy(addon2table, 0, pbuf, 0, 8);

            // The start pattern 1011 occupies modules 0-3.
            bit_pattern[0] = '1';
            bit_pattern[1] = '0';
            bit_pattern[2] = '1';
            bit_pattern[3] = '1';

            int outindex = 4;
            // Both digits begin with a space (even entries write '0'). The single 01 separator
            // after the first digit brings the total to 4 + 7 + 2 + 7 = 20.
            for (int i = 0; i < 8; i++)
            {
                for (int j = 0; j < pbuf[i]; j++)
                {
                    if ((i & 1) == 0x01)
                        bit_pattern[outindex] = '1';
                    else
                        bit_pattern[outindex] = '0';

                    outindex++;
                }

                if (i == 3)
                {
                    bit_pattern[outindex] = '0';
                    bit_pattern[outindex + 1] = '1';
                    outindex += 2;
                }
            }

            return bit_pattern;
        }


        /// <summary>
        /// Does all the job for generating the addon5 character sets. String must be of length 5!
        /// </summary>
        private Char[] _bitpattern_addon5(string data)
        {
            // Rejects any length other than five and any non-digit, so the table lookups below
            // stay in range.
            if (data.Length != 5)
                return null;
            foreach (char c in data)
            {
                if (c < '0' || c > '9')
                    return null;
            }

            char[] bit_pattern = new char[PATLEN_ADDON5];
            int[] pbuf = new int[5 * 4];

            int even_sum = data[1] - '0';
            even_sum += data[3] - '0';

            int odd_sum = data[0] - '0';
            odd_sum += data[2] - '0';
            odd_sum += data[4] - '0';

            // Digits 0, 2 and 4 are weighted 3 and digits 1 and 3 weighted 9; the last digit of
            // the sum picks the parity row. Example: 52495 gives an odd sum of 14 and an even sum
            // of 11, so 42 + 99 = 141 selects row 1.
            int weighted_sum = (even_sum * 9) + (odd_sum * 3);

            int parity_row = weighted_sum % 10;

            
            int parity;
            for (int i = 0; i < 5; i++)
            {
                char vchar = (char)(data[i] - '0');
                // Parity 1 selects charsetB for this digit.
                parity = addon5Parity[parity_row, i];
                for (int j = 0; j < 4; j++)
                {
                    if (parity == 0)
                        pbuf[i * 4 + j] = charsetA[vchar, j];
                    else
                        pbuf[i * 4 + j] = charsetB[vchar, j];
                }
            }

            // The start pattern 1011 occupies modules 0-3.
            bit_pattern[0] = '1';
            bit_pattern[1] = '0';
            bit_pattern[2] = '1';
            bit_pattern[3] = '1';

            int outindex = 4;
            // Every digit begins with a space, because even entries write '0'.
            for (int i = 0; i < 5 * 4; i++)
            {
                for (int j = 0; j < pbuf[i]; j++)
                {
                    if ((i & 1) == 0x01)
                        bit_pattern[outindex] = '1';
                    else
                        bit_pattern[outindex] = '0';

                    outindex++;
                }

                // A 01 separator follows every digit except the fifth (entries 3, 7, 11 and 15),
                // giving 4 + 35 + 8 = 47 modules.
                if (i == 3
                    || i == 3 + 4
                    || i == 3 + 4 * 2
                    || i == 3 + 4 * 3)
                {
                    bit_pattern[outindex] = '0';
                    bit_pattern[outindex + 1] = '1';
                    outindex += 2;
                }
            }

            return bit_pattern;
        }

        /// <summary>
        /// Returns the EAN-8 check digit computed from the first seven characters. It returns -1
        /// for a length other than 7 or 8, or for a non-digit anywhere, including an eighth
        /// character.
        /// </summary>
        public int checksum_ean8(string data)
        {
            if (data.Length != 7
                && data.Length != 8)
                return -1;

            int sum = 0;
            foreach (char c in data)
            {
                if (c < '0' || c > '9')
                    return -1;
            }

            char digit;
            // Positions 0, 2, 4 and 6 weigh 3 and positions 1, 3 and 5 weigh 1, so the rightmost
            // data digit weighs 3. Example: 9638507 gives 3 * (9 + 3 + 5 + 7) + (6 + 8 + 0) = 86,
            // so the check digit is 10 - 6 = 4.
            for (int i = 6; i >= 0; i--)
            {
                digit = (char)(data[i] - '0');
                if ((i & 0x01) == 0x01)
                    sum += digit;
                else
                    sum += digit * 3;
            }

            int mod = sum % 10;
            // A sum already divisible by 10 yields 0, not 10.
            if (mod != 0)
                return 10 - mod;
            return 0;
        }

        /// <summary>
        /// Returns the EAN-13 check digit computed from the first twelve characters. It returns -1
        /// for a length other than 12 or 13, or for a non-digit anywhere.
        /// </summary>
        public int checksum_ean13(string data)
        {
            if (data.Length != 12
                && data.Length != 13)
                return -1;

            int sum = 0;
            foreach (char c in data)
            {
                if (c < '0' || c > '9')
                    return -1;
            }

            char digit;
            // Odd positions weigh 3 and even ones 1, the reverse of checksum_ean8, so here too the
            // rightmost data digit weighs 3. Example: 401234567890 gives 29 + 3 * 20 = 89, so the
            // check digit is 1.
            for (int i = 11; i >= 0; i--)
            {
                digit = (char)(data[i] - '0');
                if ((i & 0x01) == 0x01)
                    sum += digit * 3;
                else
                    sum += digit;
            }

            // A sum already divisible by 10 yields 0, not 10.
            int mod = sum % 10;
            if (mod != 0)
                return 10 - mod;
            return 0;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Designer components are released only on an explicit dispose; the base class then
            // releases the window.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // CodeEAN
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "CodeEAN";
            this.Size = new System.Drawing.Size(263, 218);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
