<table width="450" border="0" cellspacing="0" cellpadding="0">
