CREATE TABLE PureWater (
    Water INT,
    Digits INT
);

INSERT INTO PureWater (Water, Digits) VALUES (1, 6);

CREATE TABLE FlowSheet (
    Perfix VARCHAR(100),
    Type INT,
    Lever INT,
    Water INT
);
