/*
 * Builds a printable C1 preview document for one location from its calculation result, a
 * semicolon-delimited monthly text block, the chart visuals of a preview window and a horizon
 * editor. GenerateDefaultReport first gathers the layout values and additional-information lines,
 * then parses the text block in a fixed order: two header rows, twelve month rows, a year row, two
 * discarded lines, then the remaining rows. It then adds a page footer, the location and model
 * tables, one or more monthly tables, the yearly values, the chart images and, when a horizon is
 * set, a horizon section. ConvertChartToImage rasterises WPF visuals into images, and
 * CalculateLeftOffset centres each legend under its chart. FetchCurrentlyUsedTimeperiods chooses
 * between configured and imported periods, and GetHorizonImage wraps the horizon editor's image
 * stream.
 */
using C1.C1Preview;
using SelratorGUI.Translation;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Meteonorm7.Windows;
using Microsoft.VisualBasic.FileIO;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using FontStyle = System.Drawing.FontStyle;
using Point = System.Windows.Point;

namespace Meteonorm7.Views
{
    /// <summary>
    /// Holds no state, so each call builds an independent document from its arguments alone.
    /// </summary>
    public static class ReportGenerator
    {
        /// <summary>
        /// montempText must contain at least the two header rows, twelve month rows and the year
        /// row. Each month and year row needs at least as many fields as the radiation header,
        /// because cells are read by header index. The preview window's charts must already have a
        /// layout, because their bounds set the image sizes.
        /// </summary>
        public static C1PrintDocument GenerateDefaultReport(
            Location location,
            string montempText,
            PreviewViewer previewWindow,
            bool demoMode,
            ResultInformationHolder resultInformations,
            Horicatcher hori)
        {
            // Get Layout Details of report
            var locationName = location.name;
            var result = location.CalculationResult;
            // Rounded to three decimals, so 46.94812 becomes 46.948; it is later printed with the
            // invariant culture, so the decimal separator is always a point.
            var latitude = Math.Round(location.Coordinates.Latitude, 3);
            var longitude = Math.Round(location.Coordinates.Longitude, 3);
            var altitude = location.Coordinates.Altitude;
            var climateRegion = result.ClimateRegion;
            var radiationModel = result.CalculationSettings.RadiationModel.Description().Translate();
            var temperatureModel = result.CalculationSettings.TemperatureModel.Description().Translate();
            var tiltModel = result.CalculationSettings.TiltModel.Description().Translate();
            // Index 0 holds the radiation period and index 1 the temperature period, matching the
            // order FetchCurrentlyUsedTimeperiods fills them in.
            var timePeriods = FetchCurrentlyUsedTimeperiods(result);
            var temperaturePeriod = timePeriods[1];
            var radiationPeriod = timePeriods[0];
            var wmo = location.GetWmo();
            // The invariant culture keeps the subject line's date format independent of the user's
            // regional settings.
            var creationDate = DateTime.Now.ToString(CultureInfo.InvariantCulture);
            var additionalInformationList = new List<string>();
            // True only when an inclination above zero was calculated and the chosen output format
            // does not ignore inclination; it adds the azimuth and inclination rows to the models
            // table.
            var hasSubDaily = result.CalculatedInclination > 0 && OutputFormatsHelper.GetOutputFormatByID(result.CalculationSettings.OutputFormat).IgnoresInclination == false;

            // Additional Information
            additionalInformationList.Add("Uncertainty of yearly values:".Translate() + " " + resultInformations.Uncertainty);
            additionalInformationList.Add("Trend of Gh / decade:".Translate() + " " + resultInformations.Trend);
            additionalInformationList.Add("Variability of Gh / year:".Translate() + " " + resultInformations.Variability);
            // A value of "-" means no interpolation locations, and the line is then left out.
            if (resultInformations.RadiationInterpolationLocations != "-")
            {
                additionalInformationList.Add("Radiation interpolation locations:".Translate() + " " + resultInformations.RadiationInterpolationLocations + " " + resultInformations.RadiationShareOfSatelliteData);
            }
            if (resultInformations.TemperatureInterpolationLocations != "-")
            {
                additionalInformationList.Add("Temperature interpolation locations:".Translate() + " " + resultInformations.TemperatureInterpolationLocations);
            }
            // The P10/P90 line appears only when the holder has a value for it.
            if (resultInformations.P10AndP90ForGlobalRadiation != null)
            {
                additionalInformationList.Add("P90 and P10 of yearly Gh, referenced to average".Translate() + ": " + resultInformations.P10AndP90ForGlobalRadiation);
            }
            // The scenario name is shown only when the global radiation period is set to the
            // future.
            if (result.CalculationSettings.GlobalRadiationTimeperiod ==
                meteonorm7DllAccess.GlobalRadiationTimeperiods.Future)
            {
                additionalInformationList.Add("Future scenario".Translate() + ": " + result.CalculationSettings.FutureScenarioName);
            }

            // fetch result files for monthly table
            List<string[]> yearlyMonthlyLines = new List<string[]>();
            List<string[]> yearlyValuelines = new List<string[]>();
            string[] headerLineRadiation, headerLinesTemperature, yearLineRadiation;
            // The parser reads the in-memory text with ";" as the field separator, and lines
            // beginning with "-" count as comments.
            using (TextFieldParser montemp = new TextFieldParser(new StringReader(montempText)))
            {
                montemp.TextFieldType = FieldType.Delimited;
                montemp.Delimiters = new[] { ";" };
                montemp.CommentTokens = new[] { "-" };

                // The first row gives the column titles (table row 0) and the second gives the
                // units (table row 1). Both are indexed by the same column positions as the data
                // rows.
                headerLineRadiation = montemp.ReadFields();
                headerLinesTemperature = montemp.ReadFields();

                // Exactly twelve rows are taken as months. If the text runs out early, ReadFields
                // returns null and that entry fails when the tables index into it.
                for (int monthRow = 0; monthRow < 12; monthRow++)
                {
                    yearlyMonthlyLines.Add(montemp.ReadFields());
                }

                // The totals row becomes the "Year" row at the bottom of every monthly table.
                yearLineRadiation = montemp.ReadFields();
                // These two lines are consumed without being parsed, so they never reach the
                // yearly values or the additional information.
                montemp.ReadLine();
                montemp.ReadLine();

                // Two-field rows go to the yearly values table until the first row of another
                // length. From then on every row, including later two-field rows, is joined with
                // "; " into the additional information. For example, rows a;b, c;d, e;f;g, h;i
                // yield two yearly rows plus the lines "e; f; g" and "h; i".
                var firstLines = true;
                while (!montemp.EndOfData)
                {
                    var fields = montemp.ReadFields();
                    // A null from ReadFields is skipped instead of being added to either list.
                    if (fields == null)
                    {
                        continue;
                    }
                    
                    if (firstLines && fields.Length == 2)
                    {
                        yearlyValuelines.Add(fields);
                    }
                    else
                    {
                        additionalInformationList.Add(string.Join("; ", fields));
                        firstLines = false;
                    }
                }
            }

            // build arrays for translated month and year columns
            string[] monthYearHeader = new string[12];
            // The twelve row labels come from Time.MonthOrYearFromRowIndex for indices 0 to 11,
            // and are later prefixed to the month rows of every table.
            for (int monthRow = 0; monthRow < 12; monthRow++)
            {
                monthYearHeader[monthRow] = Time.MonthOrYearFromRowIndex(monthRow).Translate();
            }

            // Start document
            // ReSharper disable PossibleInvalidOperationException
            var doc = new C1PrintDocument();
            // The format strings are translated before formatting, so each translation must keep
            // the {0} placeholder.
            doc.DocumentInfo.Title = string.Format("Meteonorm 7 Output Preview for {0}".Translate(), locationName);
            doc.DocumentInfo.Subject = string.Format("Created on {0}".Translate(), creationDate);
            // Page margins are fixed in centimetres and are wider on the left and bottom than on
            // the top and right.
            doc.PageLayout.PageSettings.TopMargin = "2cm";
            doc.PageLayout.PageSettings.RightMargin = "1.6cm";
            doc.PageLayout.PageSettings.LeftMargin = "2.7cm";
            doc.PageLayout.PageSettings.BottomMargin = "2.7cm";
            // These fonts are created once and shared by every render object in the document.
            var smallFont = new Font("Arial", 8f);
            var verySmallFont = new Font("Arial", 8f, FontStyle.Italic);
            var mediumFont = new Font("Arial", 8f, FontStyle.Bold);
            var largeFont = new Font("Arial", 18, FontStyle.Bold);
            var koordinatenFont = new Font("Arial", 14f);
            var modelsFont = new Font("Arial", 12);

            // Header
            RenderTable header = new RenderTable(1, 3) { Width = "100%", ColumnSizingMode = TableSizingModeEnum.Fixed };
            // The logo is loaded directly from the resource folder. Unlike the horizon legend
            // icons, this load is not inside a try block, so a missing file stops the report.
            header.Cells[0, 0].RenderObject = new RenderImage(Image.FromFile(Directories.Resource(@"Images\MN-logo-2017.png")));
            var demoText = demoMode ? " - Demo mode" : "";
            // Shows the executing assembly's version, plus a demo suffix when demoMode is set.
            header.Cells[0, 1].RenderObject = new RenderText(string.Format("Meteonorm V{0}{1}", Assembly.GetExecutingAssembly().GetName().Version, demoText), verySmallFont);
            header.Cells[0, 1].RenderObject.Style.TextAlignHorz = AlignHorzEnum.Center;
            header.Cells[0, 1].RenderObject.Style.TextAlignVert = AlignVertEnum.Center;
            // [PageNo] and [PageCount] are C1 tags that are replaced with the current page and
            // total pages when the document is rendered.
            header.Cells[0, 2].RenderObject = new RenderText("[PageNo]/[PageCount]", smallFont);
            header.Cells[0, 2].RenderObject.Style.TextAlignHorz = AlignHorzEnum.Center;
            header.Cells[0, 2].RenderObject.Style.TextAlignVert = AlignVertEnum.Center;
            // Although the variable is called header, the table is assigned as the page footer, so
            // it repeats at the bottom of every page.
            doc.PageLayout.PageFooter = header;

            // Locationdetails && header
            RenderTable locationDetails = new RenderTable(4, 3);
            // Rows 0 and 2 hold the values and rows 1 and 3 hold their captions underneath; the
            // third column takes the remaining width.
            locationDetails.Cols[0].Width = "11.4cm";
            locationDetails.Cols[1].Width = "2.65cm";
            // The top padding separates the second value row from the first caption row.
            locationDetails.Rows[2].CellStyle.Padding.Top = "3mm";
            locationDetails.Style.TextAlignVert = AlignVertEnum.Center;
            locationDetails.Cells[0, 0].RenderObject = new RenderText(locationName, largeFont);
            locationDetails.Cells[1, 0].RenderObject = new RenderText("Location name".Translate(), smallFont);
            locationDetails.Cells[0, 1].RenderObject = new RenderText(latitude.ToString(CultureInfo.InvariantCulture), koordinatenFont);
            locationDetails.Cells[1, 1].RenderObject = new RenderText("Latitude".Translate() + " [°N]", smallFont);
            locationDetails.Cells[0, 2].RenderObject = new RenderText(longitude.ToString(CultureInfo.InvariantCulture), koordinatenFont);
            locationDetails.Cells[1, 2].RenderObject = new RenderText("Longitude".Translate() + " [°E]", smallFont);

            // Without a WMO code, the first cells of rows 2 and 3 stay empty.
            if (!string.IsNullOrWhiteSpace(wmo))
            {
                locationDetails.Cells[2, 0].RenderObject = new RenderText(wmo, koordinatenFont);
                locationDetails.Cells[3, 0].RenderObject = new RenderText("WMO", smallFont);
            }

            // "{0:0}" rounds the altitude to whole metres, so 523.6 prints as 524.
            locationDetails.Cells[2, 1].RenderObject = new RenderText(string.Format("{0:0}", altitude), koordinatenFont);
            locationDetails.Cells[3, 1].RenderObject = new RenderText("Altitude [m a.s.l.]".Translate(), smallFont);
            locationDetails.Cells[2, 2].RenderObject = new RenderText(climateRegion, koordinatenFont);
            locationDetails.Cells[3, 2].RenderObject = new RenderText("Climate region".Translate(), smallFont);
            doc.Body.Children.Add(locationDetails);
            // A 3pt black bar separates the location block from the models table.
            doc.Body.Children.Add(new RenderRectangle("100%", "3pt", new LineDef(Colors.Black), Colors.Black) { Style = { Spacing = { Top = "3mm" } } });

            // Models
            RenderTable models = new RenderTable((hasSubDaily ? 6 : 4), 3) { Style = { Spacing = { Top = "3mm" } } };
            // The table has four rows, or six when hasSubDaily adds the azimuth and inclination
            // pair. Values and captions alternate in the same way as in the location table.
            models.Cols[0].Width = "5.7cm";
            models.Cols[1].Width = "5.7cm";
            models.Rows[2].CellStyle.Padding.Top = "3mm";
            models.Style.TextAlignVert = AlignVertEnum.Center;
            // SplitIfNeeded lets the table be split horizontally when it does not fit the page
            // width.
            models.SplitHorzBehavior = SplitBehaviorEnum.SplitIfNeeded;
            models.Cells[0, 0].RenderObject = new RenderText(radiationModel, modelsFont);
            models.Cells[1, 0].RenderObject = new RenderText("Radiation model".Translate(), smallFont);
            models.Cells[0, 1].RenderObject = new RenderText(temperatureModel, modelsFont);
            models.Cells[1, 1].RenderObject = new RenderText("Temperature model".Translate(), smallFont);
            models.Cells[0, 2].RenderObject = new RenderText(tiltModel, modelsFont);
            models.Cells[1, 2].RenderObject = new RenderText("Tilt radiation model".Translate(), smallFont);

            // Hyphens become en dashes in the period text, so "1991-2010" prints as "1991–2010".
            models.Cells[2, 0].RenderObject = new RenderText(temperaturePeriod.Replace("-", "–"), modelsFont);
            models.Cells[3, 0].RenderObject = new RenderText("Temperature period".Translate(), smallFont);
            models.Cells[2, 1].RenderObject = new RenderText(radiationPeriod.Replace("-", "–"), modelsFont);
            models.Cells[3, 1].RenderObject = new RenderText("Radiation period".Translate(), smallFont);
            // The horizon cell is filled under the same condition that later adds the horizon
            // page.
            if (location.Data.HorizonType != meteonorm7DllAccess.HorizonType.None)
            {
                models.Cells[2, 2].RenderObject = new RenderText(location.Data.HorizonType.Description().Translate(), modelsFont);
                models.Cells[3, 2].RenderObject = new RenderText("Horizon".Translate(), smallFont);
            }

            if (hasSubDaily)
            {
                models.Rows[4].CellStyle.Padding.Top = "3mm";
                // Rounded to whole degrees, so an azimuth of 180.4 prints as "180°".
                models.Cells[4, 0].RenderObject = new RenderText(string.Format("{0:0}°", result.CalculatedAzimuth), modelsFont);
                models.Cells[5, 0].RenderObject = new RenderText("Azimuth".Translate(), smallFont);
                models.Cells[4, 1].RenderObject = new RenderText(string.Format("{0:0}°", result.CalculatedInclination), modelsFont);
                models.Cells[5, 1].RenderObject = new RenderText("Inclination".Translate(), smallFont);
            }

            doc.Body.Children.Add(models);

            // Addition Information
            if (additionalInformationList.Count > 0)
            {
                // The title gets extra space above it and a small gap before the individual lines
                // that follow.
                var additionalInformationTitle = new RenderText("Additional information".Translate(), modelsFont) { Style = { Spacing = { Top = "1cm", Bottom = "3mm" } } };
                doc.Body.Children.Add(additionalInformationTitle);
                foreach (var info in additionalInformationList)
                {
                    doc.Body.Children.Add(new RenderText(info, smallFont));
                }
            }

            // calculate columns and rows
            var columnCount = headerLineRadiation.Length;
            // The number of columns comes from the radiation header alone; its first column is the
            // position ID, which no monthly table shows.
            var columnDataCount = columnCount - 1; // remove "Pos ID" column

            // with numbers of months to high, some months end up on the next pages, which doesn't look nice, therefore we change the column count
            const int MAX_COLS = 8;
            // Each monthly table shows up to eight data columns. When the data columns divide over
            // the pages with a remainder of one and there are more than eight, the width drops to
            // six. For example, 9 data columns give ceil(9/8)=2 pages, and 9 % 2 = 1, so the width
            // becomes 6 and the tables hold 6 and 3 columns.
            var columnDataPagingCount = MAX_COLS;
            var numberOfPages = (int)Math.Ceiling((double)columnDataCount / columnDataPagingCount);
            if (columnDataCount % numberOfPages == 1 && columnDataCount > MAX_COLS)
            {
                columnDataPagingCount = MAX_COLS - 2;
                numberOfPages = (int)Math.Ceiling((double)columnDataCount / columnDataPagingCount);
            }

            // fill columns
            for (var currentPage = 0; currentPage < numberOfPages; currentPage++)
            {
                // Data columns start at index 1 because index 0 is skipped, so with eight per
                // table the first table starts at 1 and the second at 9.
                var currentColumnDataFrom = (1 + (currentPage * columnDataPagingCount));
                // The last table is clamped to the remaining columns. With 10 columns and 6 per
                // table, the second table starts at 7 and shows min(13,10)-7 = 3 columns.
                var visibleColumns = Math.Min(currentColumnDataFrom + columnDataPagingCount, columnCount) - currentColumnDataFrom;

                // table start
                RenderTable ptable = new RenderTable(15, visibleColumns + 1) { Width = "100%" };
                // The table's 15 rows are the title and unit rows, twelve months at rows 2 to 13,
                // and the year row at row 14; column 0 holds the row labels.
                ptable.Style.Spacing.Top = "1cm";
                ptable.Style.Font = smallFont;
                ptable.CellStyle.Borders.Bottom = new LineDef("0.5pt", Colors.Black);
                ptable.CellStyle.Padding.All = "1.411mm";
                ptable.Style.TextAlignHorz = AlignHorzEnum.Center;
                ptable.Style.TextAlignVert = AlignVertEnum.Center;
                ptable.Cols[0].Width = "4cm";
                ptable.Cols[0].Style.TextAlignHorz = AlignHorzEnum.Left;
                ptable.Rows[0].Style.Font = mediumFont;
                // Rows 0 and 1 form a header group that repeats whenever the table continues onto
                // another page.
                ptable.RowGroups[0, 2].Header = TableHeaderEnum.All;
                // Style is only applied to rows with content, even if their height is 0
                ptable.Rows[0].Style.Borders.Bottom = LineDef.Empty;
                // Row 13 (December) and the year row get their own borders, and the year row gets
                // extra top padding, which sets the totals apart from the months.
                ptable.Rows[13].Style.Borders.Bottom = LineDef.Default;
                ptable.Rows[14].Style.Borders.Bottom = new LineDef("0.5pt", Colors.Black);
                ptable.Rows[14].CellStyle.Padding.Top = "2.822mm";
                ptable.Rows[14].CellStyle.Spacing.Bottom = "0.5pt";

                // fill columns and headers
                for (int column = 0; column < visibleColumns; column++)
                {
                    // Both header rows read the same column positions; in the unit row, "[C]" is
                    // shown as "[°C]".
                    ptable.Cells[0, column + 1].Text = headerLineRadiation[currentColumnDataFrom + column];
                    ptable.Cells[1, column + 1].Text = headerLinesTemperature[currentColumnDataFrom + column].Replace("[C]", "[°C]");
                }

                // fill monthly table
                ptable.Cells[0, 0].Text = "Month".Translate();
                ptable.Cells[1, 0].Text = "";
                // For imported global radiation starting after January, each month label gets a
                // year. Months before the start month belong to the following year. For example,
                // with year 2015 and start month 4, January to March show 2016 and April to
                // December show 2015.
                var appendCalculationYear = (result.GlobalRadiationDataSource == meteonorm7DllAccess.DataSource.ImportedData &&
                                             result.GlobalRadiationImportedDataMonth > 1);
                for (int monthRow = 0; monthRow < 12; monthRow++)
                {
                    var yearAdd = "";
                    if (appendCalculationYear)
                    {
                        var theYear = result.GlobalRadiationImportedDataYear;
                        if (monthRow + 1 < result.GlobalRadiationImportedDataMonth)
                        {
                            theYear++;
                        }
                        yearAdd = theYear.ToString();
                    }
                    // Without an appended year, yearAdd is empty and the label simply ends in a
                    // space.
                    ptable.Cells[2 + monthRow, 0].Text = string.Format("{0} {1}", monthYearHeader[monthRow], yearAdd);
                }

                // Data rows start below the two header rows, so after the twelve months the offset
                // is 14, which is the year row.
                var monthlyResultOffset = 2;
                foreach (var monthlyLine in yearlyMonthlyLines)
                {
                    for (int visibleCol = 0; visibleCol < visibleColumns; visibleCol++)
                    {
                        ptable.Cells[monthlyResultOffset, visibleCol + 1].Text = monthlyLine[visibleCol + currentColumnDataFrom];
                    }
                    monthlyResultOffset++;
                }

                // monthlyResultOffset is 14 here, the last row of the table.
                ptable.Cells[monthlyResultOffset, 0].Text = "Year".Translate();
                for (int visibleCol = 0; visibleCol < visibleColumns; visibleCol++)
                {
                    ptable.Cells[monthlyResultOffset, visibleCol + 1].Text = yearLineRadiation[visibleCol + currentColumnDataFrom];
                }

                // A page break follows each even-numbered table that has at least one more table
                // after it. With three tables, the break comes only after the first, so the second
                // and third share the next page.
                if (currentPage % 2 == 0 && numberOfPages - currentPage > 1)
                {
                    ptable.BreakAfter = BreakEnum.Page;
                }
                doc.Body.Children.Add(ptable);
            }

            // yearly values
            var yearlyValuesTable = new RenderTable(yearlyValuelines.Count, 2) { Style = { Spacing = { Top = "3mm" } } };
            // One row per two-field line collected during parsing; the table has zero rows if none
            // were found.
            yearlyValuesTable.Cols[0].Width = "2cm";
            yearlyValuesTable.Style.Font = smallFont;
            var yearlyValueRow = 0;
            foreach (var yearlyLine in yearlyValuelines)
            {
                yearlyValuesTable.Cells[yearlyValueRow, 0].Text = yearlyLine[0];
                yearlyValuesTable.Cells[yearlyValueRow, 1].Text = yearlyLine[1];
                yearlyValueRow++;
            }
            // The break after the yearly values starts the charts on a fresh page.
            yearlyValuesTable.BreakAfter = BreakEnum.Page;
            doc.Body.Children.Add(yearlyValuesTable);

            // Append Graphics
            // -- Monthly Radiation
            doc.Body.Children.Add(new RenderText("Monthly radiation".Translate(), koordinatenFont));
            // Charts are drawn without an offset. Each legend is shifted by half the width
            // difference so it sits centred under its chart.
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.RadiationChart, 0));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.RadiationLegend, CalculateLeftOffset(previewWindow.RadiationChart, previewWindow.RadiationLegend)));

            // -- Daily Global Radiation
            doc.Body.Children.Add(new RenderEmpty("1cm"));
            doc.Body.Children.Add(new RenderText("Daily global radiation".Translate(), koordinatenFont));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.DailyGlobalRadiationChart, 0));

            // -- Monthly Temperature
            doc.Body.Children.Add(new RenderEmpty("1cm"));
            doc.Body.Children.Add(new RenderText("Monthly temperature".Translate(), koordinatenFont));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.TemperatureChart, 0));

            // -- Daily Temperature
            doc.Body.Children.Add(new RenderEmpty(BreakEnum.Page));
            // The empty object with a page break starts the daily temperature chart on a new page.
            doc.Body.Children.Add(new RenderText("Daily temperature".Translate(), koordinatenFont));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.DailyTemperatureChart, 0));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.DailyTemperatureLegend, CalculateLeftOffset(previewWindow.DailyTemperatureChart, previewWindow.DailyTemperatureLegend)));

            // -- Precipitation
            doc.Body.Children.Add(new RenderEmpty("1cm"));
            doc.Body.Children.Add(new RenderText("Precipitation".Translate(), koordinatenFont));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.PrecipitationChart, 0));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.PrecipitationLegend, CalculateLeftOffset(previewWindow.PrecipitationChart, previewWindow.PrecipitationLegend)));

            // -- Sunshine
            doc.Body.Children.Add(new RenderEmpty("1cm"));
            doc.Body.Children.Add(new RenderText("Sunshine duration".Translate(), koordinatenFont));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.SunshineChart, 0));
            doc.Body.Children.Add(ConvertChartToImage(previewWindow.SunshineLegend, CalculateLeftOffset(previewWindow.SunshineChart, previewWindow.SunshineLegend)));

            // -- Horizon if set
            if (location.Data.HorizonType != meteonorm7DllAccess.HorizonType.None)
            {
                // The horizon section starts on its own page and is added only when a horizon type
                // is set.
                doc.Body.Children.Add(new RenderEmpty(BreakEnum.Page));
                doc.Body.Children.Add(new RenderText("Horizon".Translate(), koordinatenFont));
                // GetHorizonImage returns null when no horizon catcher was passed.
                doc.Body.Children.Add(GetHorizonImage(hori));

                // Each legend row holds up to three icon and text pairs, in columns 0–1, 2–3 and
                // 4–5.
                RenderTable horizonLegend = new RenderTable(2, 6) { Width = "80%", ColumnSizingMode = TableSizingModeEnum.Auto };
                horizonLegend.Style.Spacing.Top = "3mm";
                horizonLegend.CellStyle.TextAlignHorz = AlignHorzEnum.Left;
                horizonLegend.CellStyle.TextAlignVert = AlignVertEnum.Top;
                horizonLegend.CellStyle.Spacing.Bottom = "3mm";
                horizonLegend.Cols[0].Width = "1.5cm";
                horizonLegend.Cols[1].Width = "2cm";
                horizonLegend.Cols[2].Width = "1.5cm";
                horizonLegend.Cols[3].Width = "3cm";
                horizonLegend.Cols[4].Width = "1.5cm";
                horizonLegend.Cols[5].Width = "2.5cm";

                // currentColumn is the first column of the next free icon and text pair in the
                // current row.
                var currentColumn = 0;
                // Any failure while loading the icons or reading the editor's state is logged. The
                // legend is still added with whichever cells were filled before the failure.
                try
                {
                    var finalHorizonImage = Image.FromFile(Directories.Resource(@"Images\final_horizon.png"));
                    horizonLegend.Cells[0, 0].Style.ImageAlign.StretchHorz = false;
                    horizonLegend.Cells[0, 0].Style.ImageAlign.StretchVert = false;
                    horizonLegend.Cells[0, 0].RenderObject = new RenderImage(finalHorizonImage);
                    horizonLegend.Cells[0, 1].RenderObject = new RenderText("Final horizon".Translate(), smallFont);
                    // The topographical and custom horizon entries appear only when the user
                    // horizon has points, and they take pairs 2–3 and 4–5 beside the final
                    // horizon.
                    if (hori.HorizonEditor.UserHorizon.Count != 0)
                    {
                        currentColumn = currentColumn + 2;
                        var topoHorizonImage = Image.FromFile(Directories.Resource(@"Images\topo_horizon.png"));
                        horizonLegend.Cells[0, currentColumn].Style.ImageAlign.StretchHorz = false;
                        horizonLegend.Cells[0, currentColumn].Style.ImageAlign.StretchVert = false;
                        horizonLegend.Cells[0, currentColumn].RenderObject = new RenderImage(topoHorizonImage);
                        horizonLegend.Cells[0, currentColumn + 1].RenderObject = new RenderText("Topographical horizon".Translate(), smallFont);
                        currentColumn = currentColumn + 2;
                        horizonLegend.Cells[0, currentColumn].Style.ImageAlign.StretchHorz = false;
                        horizonLegend.Cells[0, currentColumn].Style.ImageAlign.StretchVert = false;
                        horizonLegend.Cells[0, currentColumn].RenderObject = new RenderImage(Image.FromFile(Directories.Resource(@"Images\user_horizon.png")));
                        horizonLegend.Cells[0, currentColumn + 1].RenderObject = new RenderText("Custom horizon".Translate(), smallFont);
                    }

                    // The second row starts again at column 0. Sun paths take 0–1, and reflections
                    // take the next free pair: 0–1 when sun paths are off, otherwise 2–3.
                    currentColumn = 0;
                    if (hori.HorizonEditor.SunPathsEnabled)
                    {
                        horizonLegend.Cells[1, currentColumn].Style.ImageAlign.StretchHorz = false;
                        horizonLegend.Cells[1, currentColumn].Style.ImageAlign.StretchVert = false;
                        horizonLegend.Cells[1, currentColumn].RenderObject = new RenderImage(Image.FromFile(Directories.Resource(@"Images\sun_traj.png")));
                        horizonLegend.Cells[1, currentColumn + 1].RenderObject = new RenderText("Sun paths".Translate(), smallFont);
                        currentColumn = currentColumn + 2;
                    }

                    if (hori.HorizonEditor.ReflectionPathsEnabled)
                    {
                        horizonLegend.Cells[1, currentColumn].Style.ImageAlign.StretchHorz = false;
                        horizonLegend.Cells[1, currentColumn].Style.ImageAlign.StretchVert = false;
                        horizonLegend.Cells[1, currentColumn].RenderObject = new RenderImage(Image.FromFile(Directories.Resource(@"Images\sun_reflect.png")));
                        horizonLegend.Cells[1, currentColumn + 1].RenderObject = new RenderText("Reflections".Translate(), smallFont);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }

                doc.Body.Children.Add(horizonLegend);

                // -- Horizon CSV file
                if (location.Data.HorizonFile != null)
                {
                    // The name of the file as originally loaded is preferred when it is set.
                    var horizonFileName = location.Data.UnmodifiedLoadedHorizonFile ?? location.Data.HorizonFile;
                    var filePathInformation = new RenderText(string.Format("Horizon filename: {0}".Translate(), horizonFileName), smallFont);
                    doc.Body.Children.Add(filePathInformation);
                }
            }
            // ReSharper restore PossibleInvalidOperationException

            return doc;
        }

        /// <summary>
        /// Renders a visual to a 300 dpi bitmap. Its size comes from the visual's bounds in
        /// 1/96-inch units, scaled by 300/96, so a 480-unit-wide chart with no offset becomes 1500
        /// pixels wide. A positive offset widens the bitmap and shifts the drawing right by the
        /// same amount.
        /// </summary>
        private static RenderImage ConvertChartToImage(Visual chart, double offset)
        {
            var chartBounds = VisualTreeHelper.GetDescendantBounds(chart);
            int width = (int)((chartBounds.Width + offset) * 300 / 96);
            int height = (int)(chartBounds.Height * 300 / 96);

            // render visual and convert it
            var bmp = new RenderTargetBitmap(width, height, 300, 300, PixelFormats.Pbgra32);
            var drawingVisual = new DrawingVisual();
            using (var drawingContext = drawingVisual.RenderOpen())
            {
                var visualBrush = new VisualBrush(chart);
                // The VisualBrush paints the visual's current appearance into a rectangle at the
                // given offset, sized to the bounds measured above.
                drawingContext.DrawRectangle(visualBrush, null, new Rect(new Point(offset, 0), chartBounds.Size));
            }

            bmp.Render(drawingVisual);
            var enc = new PngBitmapEncoder();
            enc.Frames.Add(BitmapFrame.Create(bmp));
            // The stream is not disposed, because an image created with Image.FromStream needs its
            // stream for as long as the image is used.
            var memoryStream = new MemoryStream();
            enc.Save(memoryStream);
            // Saving leaves the stream position at the end, so it is rewound before the image is
            // read back.
            memoryStream.Seek(0, SeekOrigin.Begin);
            return new RenderImage(Image.FromStream(memoryStream));
        }

        private static RenderImage GetHorizonImage(Horicatcher horicatcher)
        {
            // With no horizon catcher there is nothing to draw, and null is returned instead of an
            // image.
            if (horicatcher == null)
            {
                return null;
            }

            // The image comes from the stream returned by the horizon editor.
            return new RenderImage(Image.FromStream(horicatcher.HorizonEditor.GetHorizonImage()));
        }

        /// <summary>
        /// Returns half the width difference between chart and legend; for a 600-unit chart and a
        /// 400-unit legend this gives 100. The offset is negative when the legend is wider than the
        /// chart.
        /// </summary>
        private static double CalculateLeftOffset(Visual chart, Visual legend)
        {
            var widthChart = VisualTreeHelper.GetDescendantBounds(chart).Width;
            var widthLegend = VisualTreeHelper.GetDescendantBounds(legend).Width;
            return (widthChart - widthLegend) / 2;
        }

        /// <summary>
        /// Starts from the configured measurement periods for radiation (index 0) and temperature
        /// (index 1). When the data source is imported data, each period is replaced separately by
        /// its localized imported period, but only if that quantity itself came from imported data.
        /// </summary>
        private static string[] FetchCurrentlyUsedTimeperiods(meteonorm7DllAccess.DLLResult result)
        {
            var timePeriods = new string[2];
            timePeriods[0] = result.CalculationSettings.MeasurementPeriodGlobalRadiation;
            timePeriods[1] = result.CalculationSettings.MeasurementPeriodTemperature;

            if (result.CalculationSettings.DataSource == meteonorm7DllAccess.DataSource.ImportedData)
            {
                if (result.GlobalRadiationDataSource == meteonorm7DllAccess.DataSource.ImportedData)
                {
                    timePeriods[0] = result.GlobalRadiationImportedDataTimeperiodLocalized;
                }

                if (result.TemperatureDataSource == meteonorm7DllAccess.DataSource.ImportedData)
                {
                    timePeriods[1] = result.TemperatureImportedDataTimeperiodLocalized;
                }
            }
            return timePeriods;
        }
    }
}
