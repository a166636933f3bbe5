/*
 * Keeps a set of error flags as bits of one unsigned integer and turns the raised flags into a
 * single error code or a message description. AddError and RemoveError change this shared bit set.
 * GetErrorID and GetErrorHandlingPar both test the bits from 1 upward and stop at the first one
 * that is set, so the lowest set bit wins. Only the bits from 1 to 4096 are recognized by those
 * tests, while IsNoError and ResetError look at the whole value.
 */
using System.Windows.Forms; 

namespace Projektsoftware
{
    class ErrorHandler
    {
        /// <summary>
        /// Bit set of raised flags, where each bit from 1 to 4096 maps to one message in
        /// GetErrorHandlingPar and 0 means nothing is pending.
        /// </summary>
        private uint ErrorID; 

        public ErrorHandler()
        {
            // Every instance starts with no flags raised.
            ResetError();
        }
        public void ResetError()
        {
            ErrorID = 0u;
        }

        /// <summary>
        /// Clears each bit that is set in InErrorTyp and leaves the other bits as they are. For
        /// example, ErrorID 6 (2|4) with InErrorTyp 2 gives 4, and clearing a bit that is not set
        /// changes nothing.
        /// </summary>
        public void RemoveError(uint InErrorTyp)
        {
            ErrorID &= ~InErrorTyp;
        }

        /// <summary>
        /// Sets each bit of InErrorTyp, so a value with several bits raises all of them at once.
        /// Adding a flag that is already raised has no effect.
        /// </summary>
        public void AddError(uint InErrorTyp)
        {
            ErrorID |= InErrorTyp;
        }

        /// <summary>
        /// Returns only the lowest set bit among 1 to 4096, so when several errors are raised the
        /// one with the smallest value is reported first. For example, ErrorID 20 (16|4) gives 4.
        /// The result is 0 when none of these bits is set, including when only bits above 4096 are
        /// set.
        /// </summary>
        public uint GetErrorID()
        {
            uint ActErrorID = 0u;
            if (ErrorID != 0u)
            {
                if ((ErrorID & 1u) != 0u)
                {
                    ActErrorID = 1u;
                }
                else if ((ErrorID & 2u) != 0u)
                {
                    ActErrorID = 2u;
                }
                else if ((ErrorID & 4u) != 0u)
                {
                    ActErrorID = 4u;
                }
                else if ((ErrorID & 8u) != 0u)
                {
                    ActErrorID = 8u;
                }
                else if ((ErrorID & 16u) != 0u)
                {
                    ActErrorID = 16u;
                }
                else if ((ErrorID & 32u) != 0u)
                {
                    ActErrorID = 32u;
                }
                else if ((ErrorID & 64u) != 0u)
                {
                    ActErrorID = 64u;
                }
                else if ((ErrorID & 128u) != 0u)
                {
                    ActErrorID = 128u;
                }
                else if ((ErrorID & 256u) != 0u)
                {
                    ActErrorID = 256u;
                }
                else if ((ErrorID & 512u) != 0u)
                {
                    ActErrorID = 512u;
                }
                else if ((ErrorID & 1024u) != 0u)
                {
                    ActErrorID = 1024u;
                }
                else if ((ErrorID & 2048u) != 0u)
                {
                    ActErrorID = 2048u;
                }
                else if ((ErrorID & 4096u) != 0u)
                {
                    ActErrorID = 4096u;
                }
            }

            return ActErrorID;
        }

        /// <summary>
        /// Is true only when no bit at all is set, including bits above 4096 that GetErrorID and
        /// GetErrorHandlingPar pass over. Because of this, a nonzero ErrorID can make this return
        /// false while GetErrorID returns 0.
        /// </summary>
        public bool IsNoError()
        {
            return ErrorID == 0u;
        }

        /// <summary>
        /// Picks the message for the same bit that GetErrorID returns, because both methods check
        /// the bits in the same order. The two results match only while the two chains keep that
        /// order. Several bits share a text: 1, 128 and 1024 give the open-file message, 16, 64 and
        /// 512 give the save-file message, and 32 and 256 give the create-file message.
        /// </summary>
        public ErrorHandlingPar GetErrorHandlingPar()
        {
            ErrorHandlingPar StrErrHnd;
            // These defaults are returned when no recognized bit is set: no container, empty
            // resource IDs and an OK button.
            StrErrHnd.MessageContainer = MsgContainer.Nothing;
            StrErrHnd.MessageTextResourceID = "";
            StrErrHnd.MessageTitleResourceID = "";
            StrErrHnd.MessageButton = MessageBoxButtons.OK;

            // When ErrorID is zero, all the checks are skipped and the defaults above are returned
            // unchanged.
            if (ErrorID != 0u)
            {
                if ((ErrorID & 1u) != 0u)
                {
                    // Every recognized bit uses a dialog with an OK button, and only the two
                    // resource IDs differ between the branches.
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_OPEN_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_OPEN_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 2u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_READ_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_READ_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 4u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_T3_ALREADY_EXISTS";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_T3_ALREADY_READ";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 8u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_WRITE_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_WRITE_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 16u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_SAVE_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_SAVE_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 32u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_CREATE_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_CREATE_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 64u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_SAVE_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_SAVE_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 128u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_OPEN_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_OPEN_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 256u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_CREATE_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_CREATE_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 512u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_SAVE_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_SAVE_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 1024u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_OPEN_FILE";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_OPEN_FILE";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 2048u) != 0u)
                {
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    // Bit 2048 is the only one here that stands for bad input rather than a file
                    // operation. It is reached only when all lower bits are clear.
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_INVALID_INPUT";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_INVALID_INPUT";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
                else if ((ErrorID & 4096u) != 0u)
                {
                    // Bit 4096 has the lowest priority, so its message appears only when it is the
                    // sole recognized flag raised.
                    StrErrHnd.MessageContainer = MsgContainer.Dialog;
                    StrErrHnd.MessageTextResourceID = "IDS_MSG_ERR_PERMISSION_DENIED";
                    StrErrHnd.MessageTitleResourceID = "IDS_TRM_PERMISSION_DENIED";
                    StrErrHnd.MessageButton = MessageBoxButtons.OK;
                }
            }
            // All four fields are set before any branch runs, so the value is fully assigned
            // whatever ErrorID holds. Since it is a value type, the caller receives its own copy.
            return StrErrHnd;
        }
    }
}
