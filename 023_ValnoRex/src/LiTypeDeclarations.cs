namespace ValnoRex
{
}
