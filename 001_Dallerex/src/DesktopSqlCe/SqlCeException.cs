/*
 * Exception for device database failures, carrying an HRESULT, native error, message and source.
 * FromDevice sends GetOleDbError over the pipe and waits for the OleDbError reply. It builds the
 * exception from the first reported error, falling back to other text when the reply lists none.
 * Build parses a serialized error list into m_errors, and the first entry also fills the top-level
 * fields.
 */
using Dallerex.Data;

namespace Dallerex.DesktopSqlCe
{
    public class SqlCeException : DbException 
    {
        private int m_hr;
        private int m_nNative;
        private string m_strMessage = "";
        private string m_strSource = "";

        /// <summary>
        /// Takes the message as given and copies source, HRESULT and native error from the first
        /// collected error, if there is one.
        /// </summary>
        internal  SqlCeException(string strMessage,SqlCeErrorCollection errors) : base(strMessage) 
        {
            m_errors = errors;
            m_strMessage = strMessage;
            if(errors.Count > 0)
            {
                m_strSource		= errors[0].Source; 
                m_hr			= errors[0].HResult; 
                m_nNative		= errors[0].NativeError;
            }
        }

        public SqlCeException(Pipe pipe)
        {
            this.BuildFromCommand(pipe);
        }

        /// <summary>
        /// A message that is not itself an OleDbError reply carries a leading HRESULT and message
        /// string, which are read before the error list.
        /// </summary>
        public SqlCeException(PipeMessage msg)
        {
            if(msg.Code != (int)CommandCode.OleDbError)
            {
                m_hr = msg.ReadInt32();
                m_strMessage = msg.ReadString();
            }

            this.Build(msg);
        }

        public SqlCeException(Pipe pipe,string strMessage) : base(strMessage)
        {
            m_strMessage = strMessage;
            this.BuildFromCommand(pipe);
        }

        public SqlCeException(string strMessage) : base(strMessage)
        {
            m_strMessage = strMessage;
        }

        public SqlCeException(HResult hrValue) : base(hrValue.ToString())
        {
            m_hr = (int)hrValue.Value;
            m_strMessage = hrValue.ToString();
        }

        /// <summary>
        /// If the device does not answer, the result says so. With an empty error list it falls
        /// back to the pipe's first queued error message, and failing that to "Unknown error.".
        /// </summary>
        public static SqlCeException FromDevice(Pipe pipe)
        {
			pipe.Write(CommandCode.GetOleDbError);
			if(!pipe.WaitFor(CommandCode.OleDbError))
				return new SqlCeException("No exception returned from device.");

			PipeMessage msg = pipe.GetMessage();
            
            SqlCeErrorCollection errors = new SqlCeErrorCollection(msg);
            if(errors.Count > 0)
            {
                return new SqlCeException(errors[0].Message,errors);
            }

            if(pipe.ErrorCount > 0)
            {
                msg = pipe.GetError();
                return new SqlCeException(msg);
            }

            return new SqlCeException("Unknown error.");
        }

        /// <summary>
        /// With an empty error list the message is the HResult's enum name, or its number if the
        /// value has no name.
        /// </summary>
        public static SqlCeException FromDevice(HResult hrValue,Pipe pipe)
        {
			pipe.Write(CommandCode.GetOleDbError);
			if(!pipe.WaitFor(CommandCode.OleDbError))
				return new SqlCeException("No exception returned from device.");

			PipeMessage msg = pipe.GetMessage();
            
            SqlCeErrorCollection errors = new SqlCeErrorCollection(msg);
            if(errors.Count > 0)
            {
                return new SqlCeException(errors[0].Message,errors);
            }

            return new SqlCeException(hrValue);
        }

        /// <summary>
        /// An empty message adds nothing. Each entry is read as HRESULT, native error, message,
        /// source, three Int32 native errors and three parameter strings, in that order.
        /// </summary>
        internal void Build(PipeMessage msg)
        {
            if(msg.Length <= 0)
                return;

            int nErrors = msg.ReadInt32();
            for(int i = 0; i < nErrors;i++)
            {
                int[]		lNativeErrors		= new int[3];
                string[]	strParameters		= new string[3]{"","",""};

                int			hrErr				= msg.ReadInt32();
                int			nNative				= msg.ReadInt32();
                string		strMessage			= msg.ReadString();
                string		strSource			= msg.ReadString();

                lNativeErrors[0]				= msg.ReadInt32();
                lNativeErrors[1]				= msg.ReadInt32();
                lNativeErrors[2]				= msg.ReadInt32();

                strParameters[0]				= msg.ReadString(); 
                strParameters[1]				= msg.ReadString(); 
                strParameters[2]				= msg.ReadString();
				
                SqlCeError error = new SqlCeError(hrErr,nNative,strMessage,strSource,
                                    lNativeErrors,strParameters);

                m_errors.Add(error);
                if(i == 0)
                {
                    m_hr = hrErr;
                    m_nNative = nNative;
                    m_strMessage = strMessage;
                    m_strSource = strSource;
                }
            }
        }

        /// <summary>
        /// If no reply arrives the exception keeps only what its constructor set.
        /// </summary>
        internal void BuildFromCommand(Pipe pipe)
        {
			pipe.Write(CommandCode.GetOleDbError);
			if(!pipe.WaitFor(CommandCode.OleDbError))
				return;

			PipeMessage msg = pipe.GetMessage();
			this.Build(msg);
        }


        public int HResult
        {
            get{ return m_hr; }
        }

        public override string Message
        {
            get{ return m_strMessage; }
        }

        /// <summary>
        /// Read from the first collected error; 0 when the list is empty.
        /// </summary>
        public int NativeError
        {
            get
            {
                if(m_errors.Count > 0)
                {
                    return m_errors[0].NativeError; 
                }
                return 0; 
            }
        }

        public override string Source
        {
            get{ return m_strSource; }
        }

        public override string ToString()
        {
            return m_strMessage;
        }
    }
}
