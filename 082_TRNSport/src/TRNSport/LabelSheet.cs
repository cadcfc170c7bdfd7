namespace TRNSport
{
    /// <summary>
    /// Contains variables related to a sheet for drawing tables
    /// </summary>
    class LabelSheet
    {
        public bool LabelSheetChecked = false;

        //suffix used for label sheets per column
        public string Suffix
        {
            get { return suffix; }
            set { suffix = value; }
        }

        /// <summary>
        /// Sets a suffix after so many iterations
        /// </summary>
        /// <param name="column"></param>
        public void SetSuffix(int column)
        {
            string alph = "ABCDEFGHIJKLMNOPQRSTUVWXYZ";

            // column counts from 1: 1 gives "A" and 26 gives "Z"; anything outside 1 to 26 throws.
            suffix = alph[column - 1].ToString();
        }

        //sheet number. max of 6
        public string SheetPrefixAndNumber
        {
            get { return sheet_prefix_and_number; }
            // Always stored as exactly 6 characters, cut short or padded with underscores.
            set { sheet_prefix_and_number = FormatString(value, 6); }
        }

        //road number, max of 7
        public string RoadNumber
        {
            get { return road_number; }
            set { road_number = FormatString(value, 7); }
        }

        //county, max of 12
        public string County
        {
            get { return county; }
            set { county = FormatString(value, 12); }
        }

        //FIN number, max of 14
        public string FinancialNumber
        {
            get { return financial_number; }
            set { financial_number = FormatString(value, 14); }
        }

        //sheet title, but we don't know how large this sheet is going to be (not set for max)
        public string SheetTitle
        {
            get { return sheet_title; }
            set { sheet_title = value; }
        }

        //sheet title first line, max of 30
        public string SheetTitle1
        {
            get { return sheet_title1; }
            set { 
                // The first line allows 30 characters, or 24 when a second line is in use, so set
                // SheetTitle2 first.
                if (sheet_title_multiline)
                    sheet_title1 = FormatString(value, 24);
                else
                sheet_title1 = FormatString(value, 30);
            }
        }

        //sheet title second line, max of 24
        public string SheetTitle2
        {
            get { return sheet_title2; }
            set
            {
                
                // An empty second line turns the two-line layout off; anything else turns it on.
                if (value == "")
                    sheet_title_multiline = false;
                else
                    sheet_title_multiline = true;

                sheet_title2 = FormatString(value, 24);
            }
        }

        //whether the sheet title uses two lines
        public bool SheetTitleMultiLine
        {
            get { return sheet_title_multiline; }
            set { sheet_title_multiline = value; }
        }

        //sheet number prefix
        public string SheetNumberPrefix
        {
            get { return sheet_number_prefix; }
            set { sheet_number_prefix = value; }
        }

        //sheet number, no max but it does have to fit inside the sheet
        public int SheetNumber
        {
            get { return sheet_number; }
            set { sheet_number = value; }
        }

        /// <summary>
        /// Adds one to the sheet number, adds the prefix to it
        /// </summary>
        public void SetNewSheetNumber()
        {
            //add one to the sheet number, set the prefix and id
            sheet_number ++;
            // The number goes up before it is formatted, so the first sheet is 1 when starting
            // from 0.
            SheetPrefixAndNumber = sheet_number_prefix + sheet_number.ToString();
            NewSheetNumber = sheet_number.ToString();
        }

        //holder variables for the settings
        private string suffix = "";
        private string sheet_prefix_and_number = "";
        private string road_number = "";
        private string county = "";
        private string financial_number = "";
        private string sheet_title = "";
        private string sheet_title1 = "";
        private string sheet_title2 = "";
        private bool sheet_title_multiline = false;
        private string sheet_number_prefix = "";

        private int sheet_number = 0;

        //used for creating a new sheetnumber when drawing a sheet
        public string NewSheetNumber = "";
        
        /// <summary>
        /// Strings longer than max_size are cut to max_size.
        /// Shorter strings are padded with _ alternately before and after the value
        /// </summary>
        /// <param name="value"></param>
        /// <param name="max_size"></param>
        /// <returns></returns>
        public static string FormatString(string value, int max_size)
        {
            // Longer strings are cut to size; shorter ones get "_" in front first, then behind, in
            // turn: "AB" at size 5 becomes "__AB_".
            if (value.Length >= max_size)
                return value.Substring(0, max_size);
            else
            {
                bool front = false;

                //if the string is the correct size, don't do anything
                while (true)
                {
                    if (value.Length == max_size) return value;

                    //if its time to add the front and back, do so
                    if (front)
                        value += "_";
                    else
                        value = "_" + value;

                    //switch repeatedly back and forth adding a _ before and a _ after the value
                    front = !front;
                }
            }
        }
    }
}
