/*
 * Numbers figures 1 to 7; default(ResultFigureType), being 0, matches no member.
 */
namespace Evdavik.DropZone
{
    public enum ResultFigureType
    {
        conditionalmw = 1,
        schiefe = 2,
        woelbung = 3,
        lowersemivariance = 4,
        largerThanPlan = 5,
        smallerThanPlan = 6,
        conditionalstdabw = 7
    }
}
