/*
 * Plain holder for one support area's ID, label and creation time, with no loading or validation;
 * an unset DateCreated stays DateTime.MinValue.
 */
using System;

namespace Renmenex.CUManager
{
    public class Support_Area
    {

        private int mAreaID;
        private string mAreaLabel;
        private DateTime mDateCreated;


        public int AreaID { get { return mAreaID; } set { mAreaID = value; } }
        public string AreaLabel { get { return mAreaLabel; } set { mAreaLabel = value; } }
        public DateTime DateCreated { get { return mDateCreated; } set { mDateCreated = value; } }
    }
}
