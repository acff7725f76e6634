/*
 * Loads the birth-year list on a background task and reports the outcome through
 * BirthYearListLoaded, passing false if loading threw. GetBirthYears then looks names up in the
 * loaded list.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BirthYear
{
    public class ByData
    {
        public delegate void BirthYearListLoadedEventHandler(bool Success);
        public event BirthYearListLoadedEventHandler BirthYearListLoaded;

        private SortedList<string, clsByEntry> m_BirthYearList;

        public async void Initialize()
        {
            bool Success = false;

            try
            {
                await Task.Run(() => { m_BirthYearList = clsBirthYear.GetBirthyearList(); });
                Success = true;
            }
            catch (Exception)
            {
                Success = false;
            }

            if (BirthYearListLoaded != null) BirthYearListLoaded(Success);
        }

        /// <summary>
        /// Returns null for an unknown name. Stored keys are lower-cased, so only a lower-case name
        /// can match, and the list must be loaded before this is called.
        /// </summary>
        public clsByEntry GetBirthYears(String Name)
        {
            clsByEntry tmpEntry = null;

            if (m_BirthYearList.ContainsKey(Name))
            {
                tmpEntry = m_BirthYearList[Name];
            }
            return tmpEntry;
        }
    }
}
