/*
 * Part of DownloaderForm that finds the "Close" column in a two-dimensional data block, refreshes
 * the form's captions from localized strings, and removes the language-change handler when the
 * form is disposed. It also declares delegate signatures that take a response object by reference,
 * along with paired structs and enums describing option-chain rows in three layouts: CBOE, Yahoo
 * and a classic layout with no expiration date.
 */
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using DownloaderXLLibrary;
using System;
using System.Windows.Forms;

namespace DownloaderXLLibrary
{
    public partial class DownloaderForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Scans only row 0 across the array's second dimension, from its lower to its upper bound,
        /// and returns the first column whose text equals "Close" ignoring case, or -1 if none
        /// does. For example, with header cells "Date", "Open", "High", "Low", "CLOSE" and a lower
        /// bound of 0, the loop stops at index 4. "Close " with a trailing space does not match.
        /// </summary>
        private int ReturnIndexColumnClose(object[,] MasData)
        {
            int result = default;
            int IndexColumn;
            // The flag records a match, so that -1 is returned only when the loop finishes without
            // one.
            bool flag = false;
            var loopTo = Information.UBound(MasData, 2);
            for (IndexColumn = Information.LBound(MasData, 2); IndexColumn <= loopTo; IndexColumn++)
            {
                // CompareMethod.Text makes the comparison case-insensitive, and ToString is called
                // on every header cell it reaches.
                if (Strings.StrComp(MasData[0, IndexColumn].ToString(), "Close", CompareMethod.Text) == 0)
                {
                    result = IndexColumn;
                    flag = true;
                    break;
                }
            }

            if (flag == false)
                result = -1;
            return result;
        }

        /// <summary>
        /// Each caption is looked up by a numeric id, with an English fallback as the second
        /// argument. Because the method is virtual, a derived form can add its own controls to the
        /// refresh.
        /// </summary>
        protected virtual void ml_UpdateControls()
        {
            Text = MLString.ml_string(48, "Downloading process");
            ButtonCancel.Text = MLString.ml_string(51, "Cancel");
            LabelMessage.Text = MLString.ml_string(49, "Message");
            LabelQuery.Text = MLString.ml_string(50, "Query: 1");
        }




        /// <summary>
        /// The runtime's LanguageChanged event holds a reference to this form through
        /// ml_UpdateControls. Removing the handler here stops a later language change from calling
        /// into a disposed form's controls.
        /// </summary>
        private void DownloaderForm_Disposed(object sender, EventArgs e)
        {
            MlRuntime.MlRuntime.LanguageChanged -= ml_UpdateControls;
        }

        private delegate void meCloseForm();

        private delegate void OnBtcEDataLoad(ref AxdlLibrary.Api.Responses.LoadBtcEDataResponse response);

        private delegate void OnCBOEOptionsDataLoad(ref AxdlLibrary.Api.Responses.LoadCBOEOptionDataResponse response);

        private delegate void OnGoogleHistoricalDataLoad(ref AxdlLibrary.Api.Responses.LoadGoogleHistoricalDataResponse response);

        private delegate void OnHisotricalDataLoad(ref AxdlLibrary.Api.Responses.LoadYahooHistoricalDataResponse response);

        private delegate void OnPIFINHistoricalDataLoad(ref AxdlLibrary.Api.Responses.LoadPIFINHistoricalDataResponse response);

        private delegate void OnWebException();

        private delegate void OnYahooDividendsLoad(ref AxdlLibrary.Api.Responses.LoadYahooDividendsDataResponse response);

        private delegate void OnYahooOptionsDataLoaded(ref AxdlLibrary.Api.Responses.LoadYahooOptionsDataResponse response);

        private delegate void OnYahooOptionsDataLoadingError();

        /// <summary>
        /// One CBOE option row pairs a call and a put at the same strike and expiration. Net holds
        /// the value that Change holds in the Yahoo layout.
        /// </summary>
        private struct TypeCBOEOptions
        {
            public DateTime ExpirationDate;
            public decimal Strike;
            public string NameCall;
            public decimal AskCall;
            public decimal BidCall;
            public decimal NetCall;
            public decimal VolumeCall;
            public decimal LastSalePriceCall;
            public decimal OpenInterestCall;
            public string NamePut;
            public decimal AskPut;
            public decimal BidPut;
            public decimal NetPut;
            public decimal VolumePut;
            public decimal LastSalePricePut;
            public decimal OpenInterestPut;
        }

        /// <summary>
        /// Same call/put pairing as the other rows, but without an expiration date.
        /// </summary>
        private struct TypeOptionsClassic
        {
            public decimal Strike;
            public string NameCall;
            public decimal AskCall;
            public decimal BidCall;
            public decimal ChangeCall;
            public decimal VolumeCall;
            public decimal LastSalePriceCall;
            public decimal OpenInterestCall;
            public string NamePut;
            public decimal AskPut;
            public decimal BidPut;
            public decimal ChangePut;
            public decimal VolumePut;
            public decimal LastSalePricePut;
            public decimal OpenInterestPut;
        }

        private struct TypeYahooOptions
        {
            public DateTime ExpirationDate;
            public decimal Strike;
            public string NameCall;
            public decimal AskCall;
            public decimal BidCall;
            public decimal ChangeCall;
            public decimal VolumeCall;
            public decimal LastSalePriceCall;
            public decimal OpenInterestCall;
            public string NamePut;
            public decimal AskPut;
            public decimal BidPut;
            public decimal ChangePut;
            public decimal VolumePut;
            public decimal LastSalePricePut;
            public decimal OpenInterestPut;
        }

        /// <summary>
        /// The values count from 0 in the listed order, which matches the field order of
        /// TypeCBOEOptions.
        /// </summary>
        private enum mOptCBOE
        {
            ExpirationDate,
            Strike,
            NameCall,
            AskCall,
            BidCall,
            NetCall,
            VolumeCall,
            LastSalePriceCall,
            OpenInterestCall,
            NamePut,
            AskPut,
            BidPut,
            NetPut,
            VolumePut,
            LastSalePricePut,
            OpenInterestPut
        }

        /// <summary>
        /// Unlike the struct, this enum puts Bid before Ask and Last before Change, and places
        /// Strike at position 7 between the call and put groups. Any index taken from it follows
        /// this order, not TypeOptionsClassic's field order.
        /// </summary>
        private enum mOptClassic
        {
            NameCall,
            BidCall,
            AskCall,
            LastSalePriceCall,
            ChangeCall,
            VolumeCall,
            OpenInterestCall,
            Strike,
            NamePut,
            BidPut,
            AskPut,
            LastSalePricePut,
            ChangePut,
            VolumePut,
            OpenInterestPut
        }

        /// <summary>
        /// The values count from 0 and follow the field order of TypeYahooOptions. This gives 16
        /// entries, with ExpirationDate at 0 and OpenInterestPut at 15.
        /// </summary>
        private enum mOptYahoo
        {
            ExpirationDate,
            Strike,
            NameCall,
            AskCall,
            BidCall,
            ChangeCall,
            VolumeCall,
            LastSalePriceCall,
            OpenInterestCall,
            NamePut,
            AskPut,
            BidPut,
            ChangePut,
            VolumePut,
            LastSalePricePut,
            OpenInterestPut
        }
    }
}
