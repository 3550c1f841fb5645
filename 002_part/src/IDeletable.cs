/*
 * Something that can report whether it has been deleted.
 */
public interface IDeletable
{
	bool _Deleted { get; }
}
