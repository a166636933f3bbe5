/*
 * Prints one image file through System.Drawing printing, with placement, zoom, orientation and
 * margins taken from an INI file. PrintFromFile reads the settings and hands them to PrintImage.
 * PrintImage loads the image, configures a PrintDocument, chooses landscape or portrait and calls
 * Print. The PrintPage handler cannot take those settings as arguments, so PrintImage stores the
 * image, placement mode, margin and zoom in instance fields that pd_PrintPage reads while the job
 * runs. PageOffset holds the margin mode and converts centimetre offsets into hundredths of an
 * inch.
 */
using System;
using System.Drawing.Printing;
using System.IO;
using Resources;

namespace DocumentExport
{
    class PageOffset{
        /// <summary>
        /// Multiplies by 100/2.54, which turns centimetres into hundredths of an inch, the unit of
        /// page bounds under the Display page unit. For example, 2.54 gives 100 and 1 gives about
        /// 39.37.
        /// </summary>
        double cm2pt(double sz)
        {
            return sz * 100 / 2.54;
        }

        CopyMode _side;

        public CopyMode GetScaleMode() { return _side; }

        public void SetScaleMode(CopyMode value) { _side = value; }

        float _offsetX;

        public float GetOffsetX() { return _offsetX; }

        public void SetOffsetX(float value) { _offsetX = value; }

        float _offsetY;

        public float GetOffsetY() { return _offsetY; }

        public void SetOffsetY(float value) { _offsetY = value; }

        /// <summary>
        /// The offsets arrive in centimetres and are stored already converted. PrintFromFile passes
        /// the left margin as offsetX and the top margin as offsetY, and pd_PrintPage subtracts
        /// each one twice, once for each side.
        /// </summary>
        public PageOffset(CopyMode side, float offsetX,float offsetY)
        {
            SetScaleMode(side);
            SetOffsetX((float)cm2pt(offsetX));
            SetOffsetY((float)cm2pt(offsetY));
        }
    }
    class ImagePrinter
    {
        #region save the values used while printing
        /// <summary>
        /// PrintImage fills these fields before calling Print, and pd_PrintPage reads them.
        /// PrintImage's finally block disposes printImage and clears it, so the handler only has an
        /// image during that call.
        /// </summary>
        System.Drawing.Image printImage;
        ExportMode placeType;
        PageOffset margin;
        /// <summary>
        /// Zoom percentage taken from PrintImage's copeis argument; at 100 the image is drawn at
        /// the size given by its resolution.
        /// </summary>
        int initialSteps=0;
        #endregion

        /// <summary>
        /// Parses numbers with short.Parse and has no handler of its own, so a missing or
        /// non-numeric entry throws out of this method; Program.Print turns that into otherEx.
        /// Margins can only be whole centimetres because they pass through short.Parse.
        /// </summary>
        public ConversionResult PrintFromFile(string configpath)
        {
            string filepath = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText16());
            string printername = IniReader.ReadIniValue(configpath, StringTable.LookupText15(), StringTable.LookupText56());

            short numOfCopys = short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText24()));
            ExportMode imagePlaceType = (ExportMode)short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText69()));
            DuplexState imageOritation = (DuplexState)short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText29()));
            bool isColor = IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText42()) == StringTable.LookupText22() ? true : false;

            int ratio = -1;
            // This value becomes the zoom percentage, while numOfCopys becomes the printer's copy
            // count.
            int copeis = short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText47()));
            Duplex duplex = (Duplex)short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText28()));

            short marginType = (short)short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText70()));
            int marginTop = short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText71()));
            int marginLeft = short.Parse(IniReader.ReadIniValue(configpath, StringTable.LookupText23(), StringTable.LookupText72()));

            
            PageOffset marginobj = new PageOffset((CopyMode)marginType, marginLeft, marginTop);
            
            
            return PrintImage(filepath, printername, numOfCopys, imagePlaceType, imageOritation, isColor, ratio, copeis, duplex, marginobj);

        }

        /// <summary>
        /// Print various type images
        /// </summary>
        /// <param name="filepath">file to be printed</param>
        /// <param name="printername">printer name</param>
        /// <param name="numOfCopys">number of copies, must greater than zero</param>
        /// <param name="imagePlaceType">image place type, could be one of fitToPage, actualSize, custom</param>
        /// <param name="imageOritation">image oritation, could be one of auto, portrait, landscape</param>
        /// <param name="isColor">print image with color or monoChrome</param>
        /// <param name="ratio">image zoom ratio</param>
        /// <param name="copeis">zoom percentage applied to the image size</param>
        /// <param name="duplex">images are print at single or double side</param>
        /// <param name="margin">page margin, could be one of Standard, Custom, None</param>
        /// <returns></returns>
        public ConversionResult PrintImage(string filepath, string printername, short numOfCopys, ExportMode imagePlaceType, DuplexState imageOritation,
            bool isColor, int ratio, int copeis, Duplex duplex, PageOffset margin)
        {
            System.Drawing.Printing.PrintDocument pd = null;
            try{
                // Returns before any field is set or the printer is touched; the finally block
                // still runs, with pd still null.
                if (!File.Exists(filepath))
                {
                    return ConversionResult.fileNotExist;
                }
                printImage =  System.Drawing.Image.FromFile(filepath);
                placeType = imagePlaceType;
                 this.margin = margin;
                this.initialSteps = copeis;

                pd = new System.Drawing.Printing.PrintDocument();
                pd.PrinterSettings.PrinterName = printername;
                pd.PrinterSettings.Copies = numOfCopys;
                pd.PrinterSettings.Duplex = duplex;

                // Colour is set only when the named printer is valid and reports colour support;
                // otherwise the printer's default stays.
                if (pd.PrinterSettings.IsValid && pd.PrinterSettings.SupportsColor)
                {
                    pd.DefaultPageSettings.Color = isColor;
                }

                // tmpOriginwidth is the paper height in portrait (the width in landscape), and
                // tmpComparewidth scales it by the image's short-to-long side ratio. The page
                // flips only when image and page orientations differ and tmpComparewidth does not
                // exceed the other paper side. Portrait 850x1100 paper with a 4000x3000 image
                // gives 1100*0.75=825, which is not above 850, so the page flips; a 4000x3500
                // image gives 962.5 and the page stays portrait.
                if (imageOritation == DuplexState.Auto)//auto oritation
                {
                    float tmpOriginwidth = (pd.DefaultPageSettings.Landscape) ?
                    pd.DefaultPageSettings.PaperSize.Width : pd.DefaultPageSettings.PaperSize.Height;
                    float tmpOriginhidth = (pd.DefaultPageSettings.Landscape) ?
                    pd.DefaultPageSettings.PaperSize.Height : pd.DefaultPageSettings.PaperSize.Width;

                    float minLen = printImage.Width < printImage.Height ? printImage.Width : printImage.Height;
                    float maxLen = minLen == printImage.Width ? printImage.Height : printImage.Width;
                    float tmpComparewidth = tmpOriginwidth * (minLen / maxLen);

                    bool imageIsLandscape;
                    // A square image counts as portrait because only a strictly wider image is
                    // treated as landscape.
                    if (printImage.Width > printImage.Height)
                    {
                        imageIsLandscape = true;
                    }
                    else
                    {
                        imageIsLandscape = false;
                    }
                    bool pagesetLanspace = pd.DefaultPageSettings.Landscape;

                    bool imageLandspaceEqPaperLandscape = (pagesetLanspace == imageIsLandscape);
                    bool minLenLargerHeight = tmpComparewidth > tmpOriginhidth;

                    

                    if (!imageLandspaceEqPaperLandscape && !minLenLargerHeight)
                    {
                        pd.DefaultPageSettings.Landscape = !pd.DefaultPageSettings.Landscape;
                    }
                }
                else
                {
                   // Any value other than Auto and Landscape gives portrait.
                   pd.DefaultPageSettings.Landscape =
                    imageOritation == DuplexState.Landscape;
                }

                

                // Print raises PrintPage before it returns, so the stored fields and the image are
                // still valid while the handler runs; the finally block disposes them afterwards.
                pd.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.pd_PrintPage);
                pd.Print();
                return ConversionResult.Success;
            }catch(Exception e)
            {
                // Any failure, such as an unreadable image or a printing error, is reported as
                // otherEx.
                return ConversionResult.otherEx;
            }
            finally
            {
                if (pd != null)
                {
                    pd.Dispose();
                }
                if (printImage != null)
                {
                    printImage.Dispose();
                    printImage = null;
                }
            }
        }
        
        /// <summary>
        /// Draws the whole image on one page, and HasMorePages always ends false. In any page unit
        /// other than Display, nothing is drawn.
        /// </summary>
        private void pd_PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs ev)
        {
            System.Drawing.RectangleF rectDest = new System.Drawing.Rectangle(0, 0, 0, 0);

            // In Display units, sizeX and sizeY turn pixels into hundredths of an inch and apply
            // the zoom: 3000 pixels at 300 dpi with zoom 100 gives 1000, and with zoom 50 gives
            // 500.
            if (ev.Graphics.PageUnit == System.Drawing.GraphicsUnit.Display)
            {
                //the size of image
                float sizeX = this.printImage.Width * 100 / (this.printImage.HorizontalResolution) * this.initialSteps / 100;
                float sizeY = this.printImage.Height * 100 / (this.printImage.VerticalResolution) * this.initialSteps / 100;

                float maxWidth = 0;
                float maxHeight = 0;
                // Mono's printing reports an empty clip, and the page's bounds unturned in landscape.
                System.Drawing.RectangleF clip = ev.Graphics.VisibleClipBounds;
                if (clip.IsEmpty) clip = ev.PageSettings.Landscape ? new System.Drawing.RectangleF(0, 0, ev.PageBounds.Height, ev.PageBounds.Width) : ev.PageBounds;

                // With no margins the area is the whole clip, and rectDest stays at the origin
                // with zero size until a placement mode sets it.
                if (margin.GetScaleMode() == CopyMode.None)//none
                {
                     maxWidth = clip.Width;
                     maxHeight = clip.Height;
                }
                else
                {
                    // The area shrinks by the offset on both sides: a 1 cm margin is about 39.37
                    // units, so an 850-wide clip leaves about 771.3.
                    maxWidth = clip.Width - 2 * margin.GetOffsetX();
                    maxHeight = clip.Height - 2 * margin.GetOffsetY();

                    rectDest.X = margin.GetOffsetX();
                    rectDest.Y = margin.GetOffsetY();

                    // Fits the image to the area and keeps the aspect ratio.
                    if (sizeX * maxHeight >= sizeY * maxWidth)
                    {
                        // Comparing sizeX*maxHeight with sizeY*maxWidth compares the image's
                        // width-to-height ratio with the area's without dividing; a relatively
                        // wider image fills the width.
                        rectDest.Width = maxWidth;
                        rectDest.Height = (float)(rectDest.Width * (sizeY / sizeX));
                    }else 
                    {
                        rectDest.Height = maxHeight;
                        rectDest.Width = (float)(rectDest.Height * (sizeX / sizeY));
                    }
                    // Custom and actual size are placed below, inside the margins.
                    if (placeType == ExportMode.fittopage)
                    {
                        // With margins, fit-to-page ends here and draws at the top-left offset
                        // without centring; the centring branch below is reached only in None
                        // mode.
                        ev.Graphics.DrawImage(this.printImage, rectDest);
                        ev.HasMorePages = false;

                        return;
                    }
                }


                // Custom stretches the image over the whole area, so its aspect ratio is not kept;
                // in None mode the stored offsets still position it while its size is the full
                // clip.
                if (placeType == ExportMode.custom)
                {
                    rectDest = new System.Drawing.RectangleF(margin.GetOffsetX(), margin.GetOffsetY(),
                        maxWidth, maxHeight)
                        ;
                }
                else if (placeType == ExportMode.fittopage)
                {
                    // Fits the side that reaches the page edge first and centres the image along the
                    // other axis.
                    if (sizeX * maxHeight > sizeY * maxWidth)
                    {
                        // With an 850x1100 area and a 1000x500 image, this branch runs because
                        // 1000*1100 > 500*850. It gives width 850, height 425 and Y = 550 - 212.5
                        // = 337.5, with X left at 0.
                        rectDest.Width = maxWidth;
                        rectDest.Height = (float)(rectDest.Width * ((float)sizeY / (float)sizeX));
                        rectDest.Y = (maxHeight / 2) - (rectDest.Height / 2);
                    }
                    else
                    {
                        rectDest.Height = maxHeight;
                        rectDest.Width = (float)(rectDest.Height * ((float)sizeX / (float)sizeY));
                        rectDest.X = (maxWidth / 2) - (rectDest.Width / 2);
                    }
                }
                else if (placeType == ExportMode.actualsize)
                {
                    // When the image is larger than the page on either side, it falls back to
                    // fit-to-page by re-entering this handler.
                    bool first = (sizeX > maxWidth);
                    bool second = (sizeY > maxHeight);
                    if (first || second)
                    {
                        // The changed placeType stays on the instance for the rest of the job
                        // until PrintImage sets it again. In margin mode, the re-entered call
                        // draws through the early fit-to-page return.
                        placeType = ExportMode.fittopage;
                        pd_PrintPage(sender, ev);
                        return;
                    }
                    // With an 800x1050 area and a 500x300 image, X moves 150 and Y moves 375 from
                    // the margin offset, or from 0 in None mode.
                    rectDest.Width = sizeX;
                    rectDest.Height = sizeY;
                    // Centres the image at actual size, inside the margins when there are any.
                    // The offsets are never negative here because oversize images were diverted
                    // above.
                    rectDest.Y += (maxHeight - sizeY) / 2f;
                    rectDest.X += (maxWidth - sizeX) / 2f;
                }

                ev.Graphics.DrawImage(printImage, rectDest);
            }// end if
            // Reached in the non-Display case and after every placement mode except margin
            // fit-to-page, which sets the flag itself before returning.
            ev.HasMorePages = false;
        }
    }
}
