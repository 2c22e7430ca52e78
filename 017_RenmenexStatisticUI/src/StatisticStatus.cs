/*
 * Run states of a statistic, each with a fixed integer value.
 */
namespace Renmenex.StatisticUI
{
    public enum StatisticStatus
    {
        None    = 0,
        Running = 1,
        Finish = 2,
        Abort  = 3,
        Pendding=4,
    }


}
