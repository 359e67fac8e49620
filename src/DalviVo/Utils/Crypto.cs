/*
 * Declares a callback delegate that reports progress as a minimum, a maximum and a current value.
 */
using System.Security.Cryptography;
using TaldenexGo_Libs;

namespace DalviVo.Utils
{
    public delegate void CryptoProgressCallBack(int min, int max, int value);
}
